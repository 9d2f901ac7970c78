/*
 * Names the IRC reply numbers the client recognizes; most names end with their own number, while
 * LoggedOnSuccessfully_900, ERROR and MODE take 900 to 902.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public enum IrcCommand
    {
        OperatorUsernameOrPasswordDoesNotMatch_491 = 491,
        OperatorAuthenticatedSuccessfully_381 = 381,
        LoggedOnSuccessfully_900 = 900,
        ERROR = 901,
        MODE = 902,
        ModeView_221 = 221,
        EndOfWhoIs_318 = 318,
        WhoIsChannel_319 = 319,
        Channel_353 = 353,
        ChannelListingEnd_366 = 366,
        NickName_433 = 433,
        ConnectSuccessfully_255 = 255,
        LaneAuctionAlready_317 = 317
    }
}
