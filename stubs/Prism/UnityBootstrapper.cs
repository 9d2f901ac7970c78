// Stand-in for Prism.Unity's UnityBootstrapper: Run creates the Unity container, configures it
// (registering the event aggregator), lets the subclass register its types, then calls
// OnInitialized. Written from its callers.
using Prism.Events;
using Microsoft.Practices.Unity;

namespace Prism.Unity
{
    public abstract class UnityBootstrapper
    {
        public IUnityContainer Container { get; protected set; }

        public virtual void Run()
        {
            Container = new UnityContainer();
            ConfigureContainer();
            RegisterTypes();
            OnInitialized();
        }

        protected virtual void ConfigureContainer()
        {
            Container.RegisterInstance<IEventAggregator>(new EventAggregator());
        }

        protected abstract void RegisterTypes();

        protected abstract void OnInitialized();
    }
}
