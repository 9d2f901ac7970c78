using System;
using System.IO;
using System.Threading;

namespace LiveBid.Jobs.Tests
{
    /// <summary>
    /// The LiveBid stand-in answers GetSecurityProfile and generateToken for the one user that
    /// CheckUserToken last accepted (the calls name no caller), so the test processes that sign in
    /// there take turns: each holds this lock file while its tests run.
    /// </summary>
    public sealed class StandInTurn : IDisposable
    {
        readonly FileStream turn;

        public StandInTurn()
        {
            for (var until = DateTime.UtcNow.AddMinutes(10); ; Thread.Sleep(200))
            {
                try
                {
                    turn = new FileStream(Path.Combine(Path.GetTempPath(), "livebid-stand-in.lock"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None);
                    return;
                }
                catch (IOException) when (DateTime.UtcNow < until)
                {
                }
            }
        }

        public void Dispose() => turn.Dispose();
    }
}
