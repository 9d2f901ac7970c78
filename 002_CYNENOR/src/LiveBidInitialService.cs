/*
 * Implements ILiveBidInitialService by creating a BootStrapper and running it, so each call to
 * InitLiveBid builds and runs a new bootstrapper instance.
 */
using PRINETOR.Xamarin.Services;

using Android.Content;
using Xamarin.Forms;
using Prism;
using CYNENOR.LiveBid.Mobile;
using CYNENOR.LiveBid.IrcClient;
using CYNENOR.LiveBid.Mobile.Adapter;
using CYNENOR.LiveBid.Core;

using Android.Support.V4.Content;
using Android;
using Android.Content.PM;
using System.Timers;
using Acr.UserDialogs;
using Android.Graphics;

public class LiveBidInitialService : ILiveBidInitialService
{
    public void InitLiveBid()
    {
        BootStrapper bootStrapper = new BootStrapper();

        bootStrapper.Run();
    }
}
