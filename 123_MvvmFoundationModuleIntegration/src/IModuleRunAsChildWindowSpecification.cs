/*
 * A module that can open as a child window builds its wrapped view for a user and arguments.
 */
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;

namespace MvvmFoundation.ModuleIntegration
{
    public interface IModuleRunAsChildWindowSpecification : IModuleSpecification
    {
        MvvmModuleWrapperView CreateChildWindowView(IUser user, params object[] args);
    }
}
