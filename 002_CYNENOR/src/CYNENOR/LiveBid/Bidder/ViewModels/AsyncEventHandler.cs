/*
 * Event-handler delegate shape whose handlers return a Task instead of void.
 */
using CYNENOR.LiveBid.Models;
using System;
using System.Threading.Tasks;

namespace CYNENOR.LiveBid.Bidder.ViewModels
{
    public delegate Task AsyncEventHandler(object sender, EventArgs e);
}
