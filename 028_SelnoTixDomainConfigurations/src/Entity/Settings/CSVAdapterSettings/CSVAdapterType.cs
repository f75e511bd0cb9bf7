/*
 * Lists CSV adapter kinds numbered from 1, so the default value 0 matches no member.
 */
namespace SelnoTix.Domain.Configurations.Entity.Settings.CSVAdapterSettings
{
    public enum CSVAdapterType
    {
        stdfuel = 1, stdalt, fuel, fuelrules, acconfig, rmk18, aftnaddr, aptdata, crew, addinfo, 
        callsign, userapt, usernav, stdvianotvia, eraalt, sidstaravlb, ppsprice, email, NoUpload, raim,
        taxi, adequate, mel, permit, fuelstat, autoUpload, index
    };
}
