/*
 * Throws a plain Exception carrying the given message whenever the supplied object is null.
 */
using System;

namespace CYNENOR.LiveBid.Bidder.Utils
{
    public static class AssertHelper
    {
        public static void AssertNotNull(object obj, string message)
        {
            if (obj == null)
            {
                throw new Exception(message);
            }
        }
    }
}
