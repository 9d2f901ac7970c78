/*
 * Lets a horizontal drag slide the content; past a third of the view's width it runs Command once
 * with CommandArgument and snaps back, while a tap with little drag runs TapCommand. Pan and tap
 * handlers share x, startRunning and isFired, reset at every gesture end. A 200 ms one-shot timer,
 * restarted on each pan move, resets the same state when pan updates stop arriving.
 */
using Xamarin.Forms;

namespace PRINETOR.Xamarin.Controls
{
    public class SwipeContainer : ContentView
    {
        private double x;
        /// <summary>
        /// Sum of TotalX over every Running update in the current pan, not the final offset; the
        /// tap handler reads it to tell taps from drags.
        /// </summary>
        private double startRunning = 0.0;
        private System.Timers.Timer timer;
        /// <summary>
        /// Set once Command fires so one pan runs it at most once.
        /// </summary>
        private bool isFired = false;

        TapGestureRecognizer tapGestureRecognizer;

        PanGestureRecognizer panGesture;

        public static readonly BindableProperty CommandProperty =
            BindableProperty.Create<SwipeContainer, Command>(x => x.Command, default(Command));

        public Command Command
        {
            get { return (Command)GetValue(CommandProperty); }
            set { SetValue(CommandProperty, value); }
        }


        public static readonly BindableProperty TapCommandProperty =
            BindableProperty.Create<SwipeContainer, Command>(x => x.TapCommand, default(Command));

        public Command TapCommand
        {
            get { return (Command)GetValue(TapCommandProperty); }
            set { SetValue(TapCommandProperty, value); }
        }

        public static readonly BindableProperty CommandArgumentProperty =
            BindableProperty.Create<SwipeContainer, object>(x => x.CommandArgument, default(object));

        public object CommandArgument
        {
            get { return GetValue(CommandArgumentProperty); }
            set { SetValue(CommandArgumentProperty, value); }
        }

        public SwipeContainer()
        {

            panGesture = new PanGestureRecognizer();
            panGesture.PanUpdated += OnPanUpdated;

            tapGestureRecognizer = new TapGestureRecognizer();
            tapGestureRecognizer.Tapped += TapGestureRecognizer_Tapped;

            GestureRecognizers.Add(panGesture);
            GestureRecognizers.Add(tapGestureRecognizer);

            // AutoReset false makes Elapsed fire once, 200 ms after the last Start.
            timer = new System.Timers.Timer() { AutoReset = false, Interval = 200.0 };
            timer.Elapsed += Timer_Elapsed;
        }

        /// <summary>
        /// Runs on a timer thread and posts the reset to the UI thread. The pan recognizer is
        /// removed and re-added around the reset.
        /// </summary>
        void Timer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            Device.BeginInvokeOnMainThread(() =>
            {
                GestureRecognizers.Remove(panGesture);
                Content.TranslationX = 0.0;
                x = 0;
                startRunning = 0.0;
                isFired = false;
                GestureRecognizers.Add(panGesture);
            });
        }

        private void TapGestureRecognizer_Tapped(object sender, System.EventArgs e)
        {
            Content.TranslationX = 0.0;
            x = 0;
            // TapCommand is only called when it is set.
            if (System.Math.Abs(startRunning) <= 5.0)
            {
                TapCommand?.Execute(CommandArgument);
            }
            startRunning = 0.0;
            isFired = false;
        }

        void OnPanUpdated(object sender, PanUpdatedEventArgs e)
        {
            switch (e.StatusType)
            {
                case GestureStatus.Started:
                    x = 0;
                    Content.TranslationX = 0.0;
                    startRunning = 0.0;
                    isFired = false;
                    break;


                case GestureStatus.Running:
                    // x is always 0, so the content follows the pan's total offset.
                    Content.TranslationX = x + (e.TotalX);
                    startRunning += e.TotalX;

                    // Stop then Start restarts the countdown, so Elapsed comes only 200 ms after
                    // the last update.
                    timer.Stop();
                    timer.Start();

                    // E.g. in a 300-wide view a drag of 100 either way reaches the threshold;
                    // isFired keeps later updates of the same pan from running Command again.
                    if (System.Math.Abs(Content.TranslationX) >= (this.Width / 3) && !isFired)
                    {
                        this.Command.Execute(this.CommandArgument);
                        x = 0;
                        Content.TranslationX = 0;
                        isFired = true;
                    }
                    break;
                case GestureStatus.Completed:
                    x = 0;
                    Content.TranslationX = 0.0;
                    startRunning = 0.0;
                    isFired = false;
                    break;
                // Canceled resets exactly as Completed does.
                case GestureStatus.Canceled:
                    x = 0;
                    Content.TranslationX = 0.0;
                    startRunning = 0.0;
                    isFired = false;
                    break;

                default:
                    break;
            }
        }
    }
}
