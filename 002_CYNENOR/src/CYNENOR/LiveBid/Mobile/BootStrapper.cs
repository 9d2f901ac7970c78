/*
 * Sets up the app's Unity container for the Prism bootstrapper by registering one client instance
 * per service contract, a single shared LaneDetailPage, the IRC client and a page factory. The
 * configuration cache holder is then initialized with the fully populated container, so it runs
 * last.
 */
using static ALM.App;

using CYNENOR.LiveBid.Bidder.Contract;
using CYNENOR.LiveBid.Bidder.Utils;
using CYNENOR.LiveBid.IrcClient;
using CYNENOR.LiveBid.Mobile.Adapter;
using CYNENOR.LiveBid.Mobile.Factory;
using CYNENOR.LiveBid.Mobile.Service;
using CYNENOR.LiveBid.Mobile.ServiceClient;

using Microsoft.Practices.Unity;
using Prism.Unity;

namespace CYNENOR.LiveBid.Mobile
{
    public class BootStrapper : UnityBootstrapper
    {
        protected override void OnInitialized()
        {
        }

        public override void Run()
        {
            base.Run();
        }
        protected override void RegisterTypes()
        {
            Container.RegisterInstance<IAuthenticationService>(new AuthenticationServiceClient());
            Container.RegisterInstance<IConfigurationService>(new ConfigurationServiceClient());
            Container.RegisterInstance<IEventService>(new EventServiceClient());
            Container.RegisterInstance<ILaneEventService>(new LaneEventServiceClient());
            Container.RegisterInstance<IAuctionItemService>(new AuctionItemServiceClient());
            Container.RegisterInstance<IGoodsService>(new GoodsServiceClient());
            // Unity builds the page and injects the container into its constructor.
            // RegisterInstance then makes every later Resolve<LaneDetailPage> return this same
            // page.
            LaneDetailPage _LaneDetailPage = Container.Resolve<LaneDetailPage>();
            Container.RegisterInstance<LaneDetailPage>(_LaneDetailPage);
            Container.RegisterInstance(new LiveBidIrcClient());

            // The factory is resolved from Unity after the registrations above but stored in
            // SimpleContainer, so code that looks it up there gets this instance.
            SimpleContainer.Register<ILiveBidPageFactory>(Container.Resolve<LiveBidPageFactory>());

            LiveBidConfigurationCacheHolder.Initialize(Container);
        }

        protected override void ConfigureContainer()
        {
            base.ConfigureContainer();
        }
        public IUnityContainer getContainer()
        {
            return Container;
        }
    }
}
