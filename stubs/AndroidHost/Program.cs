// Stand-in for the Android device that runs the app: it does
// Android's part and no more. It reads the app's manifest, starts the MainLauncher activity, delivers
// Back and the app's return to the screen (OnPause/OnResume), and lets a user work the visible page
// from the terminal: its labels, entries and buttons are printed, a button is tapped or an entry
// typed into by its name, the menu drawer opened, and alerts are answered.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Android.App;
using Android.OS;
using Xamarin.Forms;
using Xamarin.Forms.Platform.Android;

namespace AndroidHost
{
    public static class Program
    {
        const string Help = "Commands: show | tap <button> | type <entry> <text> | pick <picker> <index> | check <checkbox> | menu | ok | cancel | back | resume | quit\n" +
            "(a control is named by its x:Name, its text, or its number in the list that show prints)";

        public static int Main(string[] args)
        {
            var app = Assembly.Load("ALM.Droid");
            ActivityThread.Log += line => Console.WriteLine("[android] " + line);
            ActivityThread.OnExit = code => { Console.WriteLine("[android] process exited (" + code + ")"); System.Environment.Exit(code); };
            Platform.PopupStack = () => Rg.Plugins.Popup.Services.PopupNavigation.PopupStack;
            ActivityThread.Start(AppContext.BaseDirectory, app);
            Console.WriteLine(Help);
            string line;
            while ((line = Console.ReadLine()) != null)
            {
                var parts = line.Trim().Split(new[] { ' ' }, 3, StringSplitOptions.RemoveEmptyEntries);
                var command = parts.Length > 0 ? parts[0] : "show";
                try
                {
                    if (command == "quit") return 0;
                    Run(command, parts);
                }
                catch (Exception ex)
                {
                    Console.WriteLine("! " + ex.GetBaseException().Message);
                }
            }
            return 0;
        }

        static void Run(string command, string[] parts)
        {
            var ui = Looper.MainLooper;
            switch (command)
            {
                case "show":
                    ui.Invoke(() => Show());
                    break;
                case "tap":
                    ui.Invoke(() => ((IButtonController)Find<Button>(Arg(parts, 1))).SendClicked());
                    break;
                case "type":
                    ui.Invoke(() => Type(Find<InputView>(Arg(parts, 1)), parts.Length > 2 ? parts[2] : ""));
                    break;
                case "check":
                    // Toggled on the Forms CheckBox itself, not through a tap on its native view.
                    ui.Invoke(() => { var c = Find<CheckBox>(Arg(parts, 1)); c.IsChecked = !c.IsChecked; });
                    break;
                case "pick":
                    ui.Invoke(() => Find<Picker>(Arg(parts, 1)).SelectedIndex = int.Parse(Arg(parts, 2)));
                    break;
                case "menu":
                    ui.Invoke(() =>
                    {
                        var md = Xamarin.Forms.Application.Current.MainPage as MasterDetailPage ?? throw new InvalidOperationException("no menu on this page");
                        md.IsPresented = !md.IsPresented;
                    });
                    break;
                case "ok":
                case "cancel":
                    ui.Invoke(() =>
                    {
                        var alert = Platform.Current.Alerts.FirstOrDefault() ?? throw new InvalidOperationException("no alert on screen");
                        Platform.Current.Answer(alert, command == "ok");
                    });
                    break;
                case "back":
                    ActivityThread.Back();
                    break;
                case "resume":
                    ActivityThread.PauseAndResume();
                    break;
                default:
                    Console.WriteLine(Help);
                    break;
            }
        }

        static string Arg(string[] parts, int i) => parts.Length > i ? parts[i] : throw new ArgumentException("a name is missing");

        /// <summary>Types as a user does: into the native text field where a renderer made one.</summary>
        static void Type(InputView entry, string text)
        {
            var native = (Platform.GetRenderer(entry)?.View as Android.Views.ViewGroup)?.FindEditText();
            // After the text is set, Completed is raised on every type command, where on a device
            // it comes only when the keyboard's action key is pressed.
            if (native != null) native.Type(text);
            else entry.Text = text;
            (entry as Entry)?.SendCompleted();
        }

        static Android.Widget.EditText FindEditText(this Android.Views.ViewGroup group)
        {
            for (int i = 0; i < group.ChildCount; i++)
            {
                var child = group.GetChildAt(i);
                if (child is Android.Widget.EditText e) return e;
                if (child is Android.Views.ViewGroup g && g.FindEditText() is Android.Widget.EditText inner) return inner;
            }
            return null;
        }

        static string NameOf(Element e) =>
            !string.IsNullOrEmpty(e.StyleId) ? e.StyleId : !string.IsNullOrEmpty(e.AutomationId) ? e.AutomationId : null;

        static IEnumerable<Element> Elements(Element root)
        {
            yield return root;
            foreach (var child in ((IElementController)root).LogicalChildren.ToList())
                foreach (var e in Elements(child)) yield return e;
        }

        /// <summary>The elements a user sees: hidden ones and what they hold are left out.</summary>
        static IEnumerable<Element> Shown(Element root) =>
            Elements(root).Where(e => e.AncestorsAndSelf().All(a => !(a is VisualElement v) || v.IsVisible));

        static IEnumerable<Element> AncestorsAndSelf(this Element e)
        {
            for (; e != null && !(e is Page); e = e.Parent) yield return e;
        }

        static Page Visible()
        {
            Platform.Current.Refresh();
            return Platform.Current.VisiblePage ?? throw new InvalidOperationException("no page on screen");
        }

        static T Find<T>(string name) where T : Element
        {
            var all = Shown(Visible()).OfType<T>().ToList();
            return all.FirstOrDefault(e => NameOf(e) == name)
                   ?? all.FirstOrDefault(e => (e as Button)?.Text == name || (e as InputView)?.Placeholder == name)
                   ?? (int.TryParse(name, out var n) && n >= 1 && n <= all.Count ? all[n - 1] : null)
                   ?? throw new InvalidOperationException("no " + typeof(T).Name + " named " + name + " on this page");
        }

        static void Show()
        {
            var page = Visible();
            Console.WriteLine("== " + page.GetType().Name + (string.IsNullOrEmpty(page.Title) ? "" : " \"" + page.Title + "\""));
            var numbers = new Dictionary<Type, int>();
            foreach (var e in Shown(page))
            {
                var kind = e is Button ? typeof(Button) : e is InputView ? typeof(InputView) : e is Picker ? typeof(Picker) : e is CheckBox ? typeof(CheckBox) : null;
                if (kind != null) numbers[kind] = numbers.TryGetValue(kind, out var n) ? n + 1 : 1;
                var name = NameOf(e);
                var tag = (kind != null ? " " + numbers[kind] : "") + (name == null ? "" : " " + name);
                switch (e)
                {
                    case Label l when !string.IsNullOrEmpty(l.Text):
                        Console.WriteLine("  label" + tag + ": " + l.Text);
                        break;
                    case Entry en:
                        Console.WriteLine("  entry" + tag + ": " + (en.IsPassword ? new string('*', (en.Text ?? "").Length) : en.Text) + (string.IsNullOrEmpty(en.Placeholder) ? "" : "  (" + en.Placeholder + ")"));
                        break;
                    case WebView w when w.Source is HtmlWebViewSource html:
                        Console.WriteLine("  web" + tag + ": " + System.Net.WebUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Replace(html.Html, "<[^>]*>", "")));
                        break;
                    case Editor ed:
                        Console.WriteLine("  editor" + tag + ": " + ed.Text + (string.IsNullOrEmpty(ed.Placeholder) ? "" : "  (" + ed.Placeholder + ")"));
                        break;
                    case Button b:
                        Console.WriteLine("  button" + tag + ": " + b.Text + (b.IsEnabled ? "" : "  (disabled)"));
                        break;
                    case CheckBox c:
                        Console.WriteLine("  checkbox" + tag + ": [" + (c.IsChecked ? "x" : " ") + "]");
                        break;
                    case Picker p:
                        Console.WriteLine("  picker" + tag + ": " + string.Join(" | ", p.Items.Select((t, i) => (i == p.SelectedIndex ? "*" : "") + i + "=" + t)));
                        break;
                }
            }
            foreach (var a in Platform.Current.Alerts)
                Console.WriteLine("  alert: " + a.Title + " " + a.Message + " [ok=" + a.Accept + (a.Cancel != null ? ", cancel=" + a.Cancel : "") + "]");
        }
    }
}
