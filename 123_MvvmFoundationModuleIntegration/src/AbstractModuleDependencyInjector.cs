/*
 * Gives MVVM modules a base that creates a SimpleInjector container in its constructor,
 * registering the given module and user as instances and the wrapper view, wrapper view model and
 * inter-module communication handler as singletons. Derived classes do the rest of the setup
 * through the abstract members. Because this happens in the base constructor, _container is
 * already populated before any derived constructor body runs. GetInterModuleCommunicationHandler
 * resolves the shared handler from that container, and Dispose releases it.
 */
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using MvvmFoundation.ModuleIntegration.InterModuleCommunicationHandling;
using MvvmFoundation;
using SimpleInjector;
using System;
using System.Windows.Controls;

namespace MvvmFoundation.ModuleIntegration
{
    // This is an abstract class (in the sense that it has abstract members, although not all members are abstract...) which MVVM modules can inherit from
    // to have an easier time building up their dependencies and performing late bindings, injections etc.
    public abstract class AbstractModuleDependencyInjector : IDependencyInjector, IDisposable
    {
        protected IModule _module;
        protected IUser _user;
        protected Container _container;
     

        // These methods *have* to be overridden
        public abstract void VerifyContainer();
        public abstract void PopulateDataTemplateCollection(UserControl mainView, DataTemplateManager dataTemplateManager);
        public abstract void PopulateViewModelCollection(ViewModelCollection viewModelCollection);
        public abstract MvvmModuleWrapperView InitializeZaldeDorChildWindow();
        public abstract MvvmModuleWrapperView InitializeZaldeDorModule();
        public abstract void PerformLateBinding();
        public abstract void PerformInjections();
        public abstract UserControl InitializeMainView();



        public AbstractModuleDependencyInjector(IModule module, IUser user)
        {
            _user = user;
            _module = module;
            PerformModuleIntegrationInjections();
        }

        
        private void PerformModuleIntegrationInjections()
        {
            // A new container per injector, so each injector has its own singletons; the
            // communication handler is shared only by code resolving from this container.
            _container = new Container();
            _container.RegisterInstance<IModule>(_module);
            _container.RegisterInstance<IUser>(_user);
            _container.Register<MvvmModuleWrapperView>(Lifestyle.Singleton);
            _container.Register<MvvmModuleWrapperViewModel>(Lifestyle.Singleton);
            _container.Register<IInterModuleCommunicationHandler,InterModuleCommunicationHandler>(Lifestyle.Singleton);
        }

        public IInterModuleCommunicationHandler GetInterModuleCommunicationHandler()
        {
            // Singleton lifestyle makes every call return the same handler. After the first
            // resolve, SimpleInjector locks the container, so later registrations throw.
            return _container.GetInstance<IInterModuleCommunicationHandler>();
        }

        /// <summary>
        /// Derived classes can override this to release their own resources; the container is
        /// disposed only on the disposing path.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                _container?.Dispose();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
