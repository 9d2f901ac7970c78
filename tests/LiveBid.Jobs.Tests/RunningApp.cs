using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Threading;
using ALM.Droid;
using Android.App;
using Android.OS;
using Rg.Plugins.Popup.Services;
using Xamarin.Forms;
using Xamarin.Forms.Platform.Android;
using Xunit.Abstractions;
using Xunit.Sdk;

[assembly: Xunit.TestCaseOrderer("LiveBid.Jobs.Tests.ByName", "LiveBid.Jobs.Tests")]

namespace LiveBid.Jobs.Tests
{
    /// <summary>The jobs follow one another in one running app, as a user does them: by name.</summary>
    public class ByName : ITestCaseOrderer
    {
        public IEnumerable<TTestCase> OrderTestCases<TTestCase>(IEnumerable<TTestCase> testCases) where TTestCase : ITestCase =>
            testCases.OrderBy(t => t.TestMethod.Method.Name, StringComparer.Ordinal);
    }

    /// <summary>
    /// The app started once, as the host (stubs/AndroidHost) starts it, against the servers that
    /// .ci/start.d starts; the page on screen is worked as the host's commands work it.
    /// </summary>
    public sealed class RunningApp
    {
        public RunningApp()
        {
            ActivityThread.OnExit = code => { };
            Platform.PopupStack = () => PopupNavigation.PopupStack;
            ActivityThread.Start(AppContext.BaseDirectory, typeof(MainActivity).Assembly);
            Wait(() => ActivityThread.TopActivity is MainActivity && Platform.Current?.VisiblePage != null);
        }

        public static T OnUi<T>(Func<T> f) => Looper.MainLooper.Invoke(f);

        public static void OnUi(Action a) => Looper.MainLooper.Invoke(a);

        public static void Wait(Func<bool> condition, int seconds = 20)
        {
            var until = DateTime.UtcNow.AddSeconds(seconds);
            while (!OnUi(condition))
            {
                if (DateTime.UtcNow > until) throw new TimeoutException("on " + OnUi(() => Visible()?.GetType().Name));
                Thread.Sleep(50);
            }
        }

        /// <summary>Waits off the main thread, for what is seen from outside the app.</summary>
        public static void Poll(Func<bool> condition, int seconds)
        {
            var until = DateTime.UtcNow.AddSeconds(seconds);
            while (!condition())
            {
                if (DateTime.UtcNow > until) throw new TimeoutException();
                Thread.Sleep(500);
            }
        }

        public static Page Visible()
        {
            Platform.Current.Refresh();
            return Platform.Current.VisiblePage;
        }

        public static T Shown<T>() where T : Page
        {
            Wait(() => Visible() is T);
            return OnUi(() => (T)Visible());
        }

        static IEnumerable<Element> Elements(Element root) =>
            new[] { root }.Concat(((IElementController)root).LogicalChildren.ToList().SelectMany(Elements));

        /// <summary>A control of the visible page by its name (x:Name), its text or its place, as the host finds it.</summary>
        public static T Find<T>(string name) where T : Element => OnUi(() =>
        {
            var all = Elements(Visible()).OfType<T>().Where(e => !(e is VisualElement v) || v.IsVisible).ToList();
            return all.FirstOrDefault(e => e.StyleId == name)
                   ?? all.FirstOrDefault(e => (e as Button)?.Text == name || (e as Entry)?.Placeholder == name)
                   ?? (int.TryParse(name, out var n) && n >= 1 && n <= all.Count ? all[n - 1] : null)
                   ?? throw new InvalidOperationException("no " + typeof(T).Name + " " + name + " on " + Visible().GetType().Name);
        });

        public static IEnumerable<string> Labels() => OnUi(() => Elements(Visible()).OfType<Label>().Select(l => l.Text).Where(t => t != null).ToList());

        public static void Tap(string button) => OnUi(() => ((IButtonController)Find<Button>(button)).SendClicked());

        public static void Type(string entry, string text) => OnUi(() => { var e = Find<Entry>(entry); e.Text = text; e.SendCompleted(); });

        public static void Back()
        {
            var page = OnUi(() => Visible());
            ActivityThread.Back();
            Wait(() => Visible() != page);
        }

        public static void Menu(string item)
        {
            OnUi(() => ((MasterDetailPage)Xamarin.Forms.Application.Current.MainPage).IsPresented = true);
            Tap(item);
        }

        /// <summary>Answers the alert whose title is given, if one comes within the time.</summary>
        public static bool Answer(string title, bool accept, int seconds)
        {
            try
            {
                Wait(() => Platform.Current.Alerts.Any(a => a.Title == title), seconds);
            }
            catch (TimeoutException)
            {
                return false;
            }
            OnUi(() => Platform.Current.Answer(Platform.Current.Alerts.First(a => a.Title == title), accept));
            return true;
        }

        /// <summary>Answers OK to "in use on another device — use it here?" when it is on screen; true.</summary>
        public static bool AnswerInUse() => OnUi(() =>
        {
            var inUse = Platform.Current.Alerts.FirstOrDefault(a => a.Title == "แจ้งเตือน");
            if (inUse != null) Platform.Current.Answer(inUse, true);
            return true;
        });

        public static void SignIn(string user)
        {
            Menu("MyAccount");
            Shown<ALM.Views.MyAccountPage>();
            Type("User", user);
            Type("Password", user);
            Tap("SignIn");
            Wait(() => ALM.App.UserAccount.UserCode == user);
        }

        /// <summary>The menu's LiveBid, answering the "in use on another device" prompt with OK if it comes.</summary>
        public static CYNENOR.LiveBid.Mobile.EventSummaryPage EnterLiveBid(string user)
        {
            Menu("LiveBid");
            Wait(() => AnswerInUse() && Visible() is CYNENOR.LiveBid.Mobile.EventSummaryPage, 40);
            var page = Shown<CYNENOR.LiveBid.Mobile.EventSummaryPage>();
            Poll(() => Irc.Names("#ChannelTemp").Any(n => n.StartsWith(user + "||")), 40);
            return page;
        }
    }

    /// <summary>A plain IRC client that looks at ngircd from outside the app (names in a channel) and works it as its operator.</summary>
    public sealed class Irc : IDisposable
    {
        readonly TcpClient tcp = new TcpClient("127.0.0.1", 16667);
        readonly StreamReader reader;
        readonly StreamWriter writer;
        readonly string nick = "probe" + Guid.NewGuid().ToString("N").Substring(0, 8);

        public Irc()
        {
            reader = new StreamReader(tcp.GetStream());
            writer = new StreamWriter(tcp.GetStream()) { NewLine = "\r\n", AutoFlush = true };
            Send("NICK " + nick);
            Send("USER probe 0 * :probe");
            Until(l => l.Contains(" 001 "));
        }

        public void Send(string line) => writer.WriteLine(line);

        public string Until(Func<string, bool> match)
        {
            tcp.ReceiveTimeout = 20000;
            for (string line; (line = reader.ReadLine()) != null;)
            {
                if (line.StartsWith("PING")) Send("PONG" + line.Substring(4));
                else if (match(line)) return line;
            }
            throw new IOException("closed");
        }

        public static string[] Names(string channel)
        {
            using (var irc = new Irc())
            {
                irc.Send("NAMES " + channel);
                var line = irc.Until(l => l.Contains(" 353 ") || l.Contains(" 366 "));
                return line.Contains(" 353 ") ? line.Substring(line.LastIndexOf(':') + 1).Split(' ').Select(n => n.TrimStart('@', '+')).ToArray() : new string[0];
            }
        }

        public void Dispose() => tcp.Dispose();
    }
}
