/*
 * Validates the account passed in at construction and reports at most one critical finding: an
 * invalid name (code 300) or a closed account (code 301). CheckEnvironment runs the name test
 * first and returns as soon as one test fails, so the closed test only sees a non-null account
 * whose name has some non-whitespace character. An empty result means the account passed. Repair
 * is not offered.
 */
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using Infrastructure.Interfaces;
using System;


namespace Infrastructure.EnviromenteCheck
{
  public class AccountClosedCheck : IEnviromenteCheck
  {
    private const string AccountClosedErrorMessage = "PPS acc is closed. Please contact SelnoTix for reactivation.";
    private const string AccountNameInvalidErrorMessage = "PPS acc name is invalid. Please contact SelnoTix.";

    private readonly IAccount account;
    public AccountClosedCheck( IAccount account )
    {
      this.account = account;
    }

    public EnvoirementCheckResult CheckEnvironment()
    {
      // This test must stay ahead of AccountIsClosed, which throws on a null account or an empty
      // name instead of reporting a finding.
      if ( AccountNameIsInValid( account ) )
      {
        return CreateEnvironmentCheckResult(
          errorCode: 300,
          userMessage: AccountNameInvalidErrorMessage,
          severityLevel: SeverityLevel.Critical );
      }

      if ( AccountIsClosed( account ) )
      {
        return CreateEnvironmentCheckResult(
          errorCode: 301,
          userMessage: AccountClosedErrorMessage,
          severityLevel: SeverityLevel.Critical );
      }

      return new EnvoirementCheckResult();
    }

    private static EnvoirementCheckResult CreateEnvironmentCheckResult( int errorCode, string userMessage, SeverityLevel severityLevel )
    {
      var result = new EnvoirementCheckResult();
      result.AddEntry(
        new EnvoirementCheckEntry()
        {
          Severity = severityLevel,
          ErrorCode = errorCode,
          UserMessage = userMessage
        } );

      return result;
    }

    private static bool AccountIsClosed( IAccount acc )
    {
      if ( acc == null )
        throw new ArgumentNullException();

      if ( String.IsNullOrEmpty( acc.Name ) )
        throw new ArgumentException();

      // Leading whitespace is ignored: for " +ABC" the trimmed name starts with "+", so the
      // account counts as closed and code 301 is returned. The earlier whitespace test guarantees
      // that Substring(0, 1) has a character to take.
      return ( acc.Name.TrimStart().Substring( 0, 1 ) == "+" );
    }

    private static bool AccountNameIsInValid( IAccount acc )
    {
      if ( acc == null )
        return true;

      return String.IsNullOrWhiteSpace( acc.Name );
    }

    public EnvoirementCheckResult RepairEnvironment()
    {
      throw new NotSupportedException();
    }
  }
}
