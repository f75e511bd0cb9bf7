/*
 * Upload-target type for aircraft types. It names the column read from data rows, lets the user
 * type recipients, stores a typed value in the item's AcftType field and checks typed input.
 * Validation splits on commas and returns the first problem found as text, or an empty string when
 * every tag passes.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using System.Runtime.Serialization;
using System.Data;

namespace ASDocumentUpload.Entity {
  [DataContract]
  public class EDocumentUploadTypeAcftType : EDocumentUploadTypeSelectable {

    public override string Name {
      get {
        return "Aircraft type";
      }
    }
    public override UploadType Type {
      get { return UploadType.AircraftType; }
    }

    public override string GetDataRowName(System.Data.DataRow row)
    {
      return row["AcftType"].ToString();
    }

    public override bool SelectByTyping
    {
      get
      {
        return true;
      }
    }

    public override int UploadTypeId {
      get {
        return -4;
      }
    }
    protected override void SetKeyValue(IEDocumentUploadItem key, string[] value) {
      key.AcftType = value[0];
    }

    /// <summary>
    /// The whole typed string is stored unsplit, so a comma list becomes one AcftType value.
    /// </summary>
    public override IEDocumentUploadItem GetRecipientFromString(string recipient) {
      return new EDocumentUploadItem() {
        AcftType = recipient
      };
    }

    public override string GetRecipientError(string recipient) {
      string[] tTags = recipient.Split(',');
      foreach (string tTag in tTags) {
        // Tags are not trimmed. For example, "A3,B737" fails at "A3" (two characters) with
        // "Aircraft type A3 is too short".
        if (tTag.Length < 3) return string.Format("Aircraft type {0} is too short", tTag);
        if (HasInvalidChar(tTag, "QWERTYUIOPASDFGHJKLZXCVBNM0123456789-_")) return string.Format("Aircraft type {0} has invalid character(s)", tTag);
      }
      return "";
    }
  }
}
