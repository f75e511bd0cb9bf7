/*
 * A lazily created instance turns command handler locations into assembly singleton addresses.
 * Each address pairs an assembly file with a factory type name derived from the location's group.
 * Default locations are unwrapped first, and any other location yields null. This ResolveLocation
 * hides rather than overrides MLocator's, so calls through an MLocator or IMLocator reference use
 * MLocator's dispatch.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Domain.ASLocation.Location.Derived_Location_types;
using SelnoTix.Utility.ASIoUtility;
using System;

namespace SelnoTix.Domain.ASLocation.Locator.SharedDataLocator
{
    public class MCommandHandlerLocator : MLocator
    {
        private static MCommandHandlerLocator s_Instance;

        /// <summary>
        /// The constructor is protected, so subclasses can exist beside the shared Instance.
        /// </summary>
        protected MCommandHandlerLocator() : base()
        {
        }

        public static MCommandHandlerLocator Instance
        {
            get
            {
                if (s_Instance == null)
                {
                    s_Instance = new MCommandHandlerLocator();
                }

                return s_Instance;
            }
        }

        public IAddress ResolveLocation(ILocation location)
        {
            // Defaults are unwrapped before the type test, so nested defaults recurse until a
            // command handler location or another type is reached.
            if (location is IDefaultLocation)
            {
                return ResolveLocation((location as IDefaultLocation).ActualLocation);
            }
            else if (location is MCommandHandlerLocation)
            {
                return getSharedCorporateLocation(location as MCommandHandlerLocation);
            }

            return null;
        }

        protected virtual IAddress getSharedCorporateLocation(MCommandHandlerLocation location)
        {
            return new MAssemblySingletonAddress(resolveFileName(location), resolveTypeName(location));
        }


        protected ASFileName resolveFileName(MCommandHandlerLocation location)
        {
            // Group names are compared case-insensitively under the current culture; a null
            // GroupName throws NullReferenceException here.
            if (location.GroupName.Equals( "DataManagement", StringComparison.CurrentCultureIgnoreCase))
            {
                return new ASFileName(@"C:\Work\Source\Domain\ASCommand.root\ASDataManagementCommands_v_0_1\ASDataManagementCommands_v_0_1\bin\Debug\ASDataManagementCommands_v_0_1.dll");
            }
            return new ASFileName(@"");
        }

        protected string resolveTypeName(MCommandHandlerLocation location)
        {
            if (location.GroupName.Equals("DataManagement", StringComparison.CurrentCultureIgnoreCase))
            {
                return "EDataManagementCommandHandlerFactory";
            }
            // Example: group Routing gives ERoutingCommandHandlerFactory.
            return "E" + location.GroupName + "CommandHandlerFactory";
        }

    }
}
