/*
 * Runs the animation panel that pairs a local time bar (an AnimatorBar range and a TimeCursor)
 * with a KeyframeEditor panel. Child 0 of that panel is the KeyframeEditor control, and every
 * later child is one keyframe row: a Grid whose child 0 is a StackPanel of KeyframePoint elements.
 * The start, duration and end text fields are kept in step by their change handlers, and the range
 * they set bounds wheel zooming and mouse panning. Each range change is pushed to the editor, the
 * cursor and every keyframe point. Cursor moves go to the main window's timeline through
 * SetTimelineCursor, which does nothing until ShowPresetAnimation or ShowKeyframes has stored that
 * timeline.
 */
using Prototype.Components.Timeline;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;

namespace Prototype.Components.Animator
{
    /// <summary>
    /// Interaction logic for Animator.xaml
    /// </summary>
    public partial class Animator : UserControl
    {
        /// <summary>
        /// Set on mouse down when the press is not on the cursor. While non-null, the move handler
        /// pans the visible range. Cleared on mouse up.
        /// </summary>
        private AnimatorBar drag = null;
        /// <summary>
        /// Set on mouse down when the press lands within 3 px of the cursor. While non-null, the
        /// move handler steps the cursor. Only one of drag and cursor is set by a given press.
        /// </summary>
        private TimeCursor cursor = null;
        /// <summary>
        /// The six target-axis toggles for the animated object. click_TargetAxis treats them as one
        /// exclusive group, and click_ConfirmSelection unchecks them all.
        /// </summary>
        private List<ToggleButton> axisOptions;
        /// <summary>
        /// The six toggles for picking another object's axis. They form a second exclusive group,
        /// used while otheraxis is checked.
        /// </summary>
        private List<ToggleButton> axisSelectionOptions;
        /// <summary>
        /// The transition curve toggles. click_TransitionType keeps exactly the clicked one
        /// checked.
        /// </summary>
        private List<ToggleButton> transitionOptions;

        /// <summary>
        /// The main window's timeline. It stays null until a Show method finds it through the
        /// parent chain, so the handlers that relay to it must wait until one of those methods has
        /// run.
        /// </summary>
        private Timeline.Timeline timeline;
        /// <summary>
        /// Pointer position in AnimatorBar coordinates at the last press, or at the last applied
        /// move. The move handler measures its distances from it.
        /// </summary>
        private Point offset;

        /// <summary>
        /// The lists are built after InitializeComponent because the named toggle fields are
        /// assigned only by that call.
        /// </summary>
        public Animator()
        {
            InitializeComponent();
            axisOptions = new List<ToggleButton>() { xaxis, yaxis, zaxis, xaxisneg, yaxisneg, zaxisneg };
            axisSelectionOptions = new List<ToggleButton>() { xaxisselection, yaxisselection, zaxisselection, xaxisselectionneg, yaxisselectionneg, zaxisselectionneg };
            transitionOptions = new List<ToggleButton>() { linear, easein, easeout, easeinout };
        }

        /// <summary>
        /// Switches to the preset parameter view. It fills defaults for the two known presets and
        /// locks the keyframe and auto-keying modes, which ShowKeyframes unlocks again. The parent
        /// walk expects exactly four Grid levels under MainWindow; any other nesting gives a null
        /// and then an exception.
        /// </summary>
        public void ShowPresetAnimation(string presetAnimation)
        {
            // find timeline 
            timeline = (((((Parent as Grid).Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).timelineXaml;
            // update visibility elements
            keyframeview.Visibility = Visibility.Collapsed;
            fcurveview.Visibility = Visibility.Collapsed;
            axisselection.Visibility = Visibility.Collapsed;
            presetview.Visibility = Visibility.Visible;

            // change parameters of preset animation
            title.Content = "Set parameters for " + presetAnimation + " preset animation";
            // Preset names other than these two leave the label, the field texts and the
            // target-axis visibility as they were last set.
            switch (presetAnimation)
            {
                case "Move":
                    transformationpresetlabel.Content = "Distance [cm]";
                    // Move and scale share a 20-unit duration but differ in default amount and in
                    // whether a target axis can be chosen.
                    transformationpreset.Text = "4.3";
                    durationpreset.Text = "20";
                    targetaxisselection.Visibility = Visibility.Visible;
                    break;
                case "Scale horizontally":
                    transformationpresetlabel.Content = "Scale";
                    transformationpreset.Text = "1.4";
                    durationpreset.Text = "20";
                    targetaxisselection.Visibility = Visibility.Collapsed;
                    break;
            }
            // disable modes keyframe and autokeying
            keyframes.IsChecked = keyframes.IsEnabled = fcurve.IsEnabled = false;
            // With auto-keying off and disabled, manual keying is also disabled, so neither kind
            // of keying is available in preset mode.
            autokeying.IsChecked = autokeying.IsEnabled = setkey.IsEnabled =setkeycontext.IsEnabled= false;
        }

        /// <summary>
        /// Switches to the keyframe view. Auto-keying starts checked, so set-key stays disabled.
        /// This is the same rule click_AutoKeying applies.
        /// </summary>
        public void ShowKeyframes()
        {
            // find timeline 
            timeline = (((((Parent as Grid).Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).timelineXaml;
            // update visibility elements
            presetview.Visibility = Visibility.Collapsed;
            fcurveview.Visibility = Visibility.Collapsed;
            axisselection.Visibility = Visibility.Collapsed;
            // The axis selection overlay is collapsed too, in case the user left preset mode while
            // it was open.
            keyframeview.Visibility = Visibility.Visible;
            // activate modes keyframe and autokeying
            keyframes.IsChecked = keyframes.IsEnabled = fcurve.IsEnabled = true;
            autokeying.IsChecked = autokeying.IsEnabled = true;
            setkey.IsEnabled = setkeycontext.IsEnabled = false;

            // remove animation title above timeline
            title.Content = string.Empty;
        }

        /// <summary>
        /// Shows the F-curve view without refreshing the timeline reference, and it leaves
        /// axisselection untouched.
        /// </summary>
        public void ShowFCurve()
        {
            // update visibility elements
            fcurveview.Visibility = Visibility.Visible;
            presetview.Visibility = Visibility.Collapsed;
            keyframeview.Visibility = Visibility.Collapsed;

            title.Content = "F-Curve illustration (no interaction implemented)";
        }

        /// <summary>
        /// Wheel without Alt zooms the local range. Wheel with Alt is handled by move_TimeCursor,
        /// whose Alt test is the exact opposite. The sender must be a Grid whose child 0 is the
        /// AnimatorBar.
        /// </summary>
        public void zoom_Timeline(object sender, MouseWheelEventArgs e)
        {
            if (!(Keyboard.IsKeyDown(Key.LeftAlt) || Keyboard.IsKeyDown(Key.RightAlt)))
            {
                Point pos = e.GetPosition(AnimatorBar);

                var animatorBar = sender as Grid;
                AnimatorBar bar = animatorBar.Children[0] as AnimatorBar;
                KeyframeEditor keyframeEditor = KeyframeEditor.Children[0] as KeyframeEditor;

                // The width of the visible range in time units, which decides below whether
                // another zoom step is allowed.
                var span = bar.Maximum - bar.Minimum;
                // When a trim is negative, its size widens the allowed zoom-out span, and
                // TrimmEnd wins if both are negative.
                int trimOffset = 0;
                if (keyframeEditor.TrimmEnd < 0) trimOffset = -keyframeEditor.TrimmEnd;
                else if (keyframeEditor.TrimmStart < 0) trimOffset = -keyframeEditor.TrimmStart;
                // && binds tighter than ||. Zooming out (Delta < 0) is allowed while span <
                // duration + trimOffset, and zooming in while span > 10. The test uses the span
                // before the step, so a step can overshoot: a span of 11 zoomed in over the middle
                // becomes 9. Integer division turns any Delta below 120 into a zero step.
                if ((span < (Double.Parse(durationfield.Text) + trimOffset)) && e.Delta < 0 || span > 10 && (e.Delta > 0))
                {
                    // The 540-wide bar is split in thirds at 180 and 360. In the left third only
                    // Maximum moves, so the left edge stays put. In the right third only Minimum
                    // moves, and in the middle both move. Delta is an int, so one 120 notch moves
                    // an edge by 1: wheel up over the left third turns 0–20 into 0–19, over the
                    // middle into 1–19.
                    if (pos.X < 180)
                        bar.Maximum = bar.Maximum - (e.Delta / Mouse.MouseWheelDeltaForOneLine);
                    else if (pos.X > 360)
                        bar.Minimum = bar.Minimum + (e.Delta / Mouse.MouseWheelDeltaForOneLine);
                    else
                    {
                        bar.Maximum = bar.Maximum - (e.Delta / Mouse.MouseWheelDeltaForOneLine);
                        bar.Minimum = bar.Minimum + (e.Delta / Mouse.MouseWheelDeltaForOneLine);
                    }
                }
                // The top edge is clamped to the end field. A negative TrimmEnd extends that
                // limit: with end 20 and TrimmEnd -5, Maximum may reach 25, and anything at or
                // below 25 is left alone.
                if (bar.Maximum > Double.Parse(endfield.Text))
                {
                    if (keyframeEditor.TrimmEnd < 0)
                    {
                        if (bar.Maximum > (Double.Parse(endfield.Text) - keyframeEditor.TrimmEnd))
                        {
                            bar.Maximum = Double.Parse(endfield.Text) - keyframeEditor.TrimmEnd;
                        }
                    }
                    else
                        bar.Maximum = Double.Parse(endfield.Text);
                }
                // The same clamp applies at the bottom: with start 0 and TrimmStart -3, Minimum
                // may go down to -3 but no further.
                if (bar.Minimum < Double.Parse(startfield.Text))
                {
                    if (keyframeEditor.TrimmStart < 0)
                    {
                        if (bar.Minimum < (Double.Parse(startfield.Text) + keyframeEditor.TrimmStart))
                        {
                            bar.Minimum = Double.Parse(startfield.Text) + keyframeEditor.TrimmStart;
                        }
                    }
                    else
                        bar.Minimum = Double.Parse(startfield.Text);
                }
                // The editor follows the new range. StartOffset is the visible start relative to
                // the start field, truncated: Minimum -3 with start 0 gives -3.
                keyframeEditor.Minimum = bar.Minimum;
                keyframeEditor.Maximum = bar.Maximum;
                keyframeEditor.StartOffset = (int)(keyframeEditor.Minimum - Double.Parse(startfield.Text));

                // This local cursor is child 1 of the AnimatorBar grid and shadows the cursor
                // field.
                TimeCursor cursor = AnimatorBar.Children[1] as TimeCursor;
                cursor.Minimum = bar.Minimum;
                cursor.Maximum = bar.Maximum;

                // The loop starts at 1 to skip the KeyframeEditor control at child 0. Every row's
                // points get the same range so they line up with the bar.
                for (int i = 1; i < KeyframeEditor.Children.Count; i++)
                {
                    Grid keyframeGrid = KeyframeEditor.Children[i] as Grid;
                    StackPanel keyframePoints = keyframeGrid.Children[0] as StackPanel;

                    foreach (KeyframePoint k in keyframePoints.Children)
                    {
                        k.Minimum = bar.Minimum;
                        k.Maximum = bar.Maximum;
                    }
                }
            }
        }

        #region keyframes
        /// <summary>
        /// Appends one keyframe row of four points, all placed at the cursor's current time.
        /// Translate uses offset 10 while rotation is collapsed, and it shows a popup and adds
        /// nothing while only rotation is open. When both expanders are open neither branch runs
        /// and Offset is not set. Rotate uses 110 below an open translation row, otherwise 35. Any
        /// other name sets no offset.
        /// </summary>
        public void createKeyframePoint(string transformation)
        {
            Grid grid = new Grid();
            Label contextMenuScrollingNotification = null;
            StackPanel keyframePoints = new StackPanel() { Orientation = Orientation.Vertical };
            for (int i = 0; i < 4; i++)
            {
                // The cursor's position is the last entry of its Ticks collection; the code
                // appends ticks and never removes them, so Ticks.Last() is read as the current
                // time throughout.
                KeyframePoint keyframePoint = new KeyframePoint
                {
                    KeyOrder = i,
                    Fill = new SolidColorBrush(Colors.LightBlue),
                    Maximum = TimeCursor.Maximum,
                    Minimum = TimeCursor.Minimum,
                    TickFrequency = 1,
                    Ticks = { TimeCursor.Ticks.Last() },
                    Visibility = Visibility.Visible
                };
                switch (transformation)
                {
                    case "Translate":
                        if (!rotationexpander.IsExpanded)
                        {
                            keyframePoint.Offset = 10;
                            translationexpander.IsExpanded = true;
                        }
                        else if (rotationexpander.IsExpanded && !translationexpander.IsExpanded)
                        {
                            // warn user that interaction is not possible, due to Enum in production 
                            (((((Parent as Grid).Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).ShowPopup("Command not available!", "Funclionality of this prototype is limited. The command is not possible to perform, stick to the Test-case scenarios!");
                            // The popup fires on the first pass of the loop, so the return leaves
                            // before any row is added.
                            return;
                        }
                        break;
                    case "Rotate":
                        if (translationexpander.IsExpanded)
                        {
                            // The label's top padding of 115 matches the row offset of 110 used
                            // when rotation sits below translation.
                            contextMenuScrollingNotification = new Label() { Content = "Scrolling will be enabled in production app!", Padding = new Thickness(100, 115, 0, 0) };
                            keyframePoint.Offset = 110;
                        }
                        else
                            keyframePoint.Offset = 35;

                        rotationexpander.IsExpanded = true;
                        break;
                }

                // The item order is relied upon: EnableGoToKeyOptions reads Items[0] and Items[1]
                // as previous and next. Both start disabled until at least two rows exist.
                ContextMenu keyframeContextMenu = new ContextMenu();
                MenuItem toPreviousKey = new MenuItem() { Header = "Go to previous key", IsEnabled = false };
                MenuItem toNextKey = new MenuItem() { Header = "Go to next key", IsEnabled = false };
                MenuItem copy = new MenuItem() { Header = "Copy", IsEnabled = true };
                MenuItem delete = new MenuItem() { Header = "Delete" };

                toPreviousKey.Click += click_PreviousKey;
                toNextKey.Click += click_NextKey;
                // Copy is shown enabled but has no click handler.
                delete.Click += click_DeleteKey;

                keyframeContextMenu.Items.Add(toPreviousKey);
                keyframeContextMenu.Items.Add(toNextKey);
                keyframeContextMenu.Items.Add(new Separator());
                keyframeContextMenu.Items.Add(copy);
                keyframeContextMenu.Items.Add(delete);

                keyframePoint.ContextMenu = keyframeContextMenu;
                keyframePoints.Children.Add(keyframePoint);
            }
            // The points stack must stay child 0 of the row, because every other method reads
            // Children[0] as the StackPanel. The optional label goes after it.
            grid.Children.Add(keyframePoints);
            if (contextMenuScrollingNotification != null)
                grid.Children.Add(contextMenuScrollingNotification);

            KeyframeEditor.Children.Add(grid);

            // A count above 2 means the editor plus at least two rows, so there is a neighbour to
            // jump to.
            if (KeyframeEditor.Children.Count > 2)
            {
                EnableGoToKeyOptions(grid);
            }

        }

        /// <summary>
        /// Moves the local cursor to a typed time. The null check covers the handler running before
        /// currentfield is assigned. Text that does not parse, such as "" or "-", is ignored until
        /// it does.
        /// </summary>
        public void textChanged_current(object sender, RoutedEventArgs e)
        {
            if (currentfield != null)
            {
                if (IsNumber(currentfield))
                {
                    TimeCursor.Ticks.Add(Double.Parse(currentfield.Text, CultureInfo.InvariantCulture));
                    SetTimelineCursor();
                }
            }
        }

        #region contextMenuKeyframePoint
        /// <summary>
        /// Jumps the cursor to the first point of the row above the clicked one. Rows are visited
        /// in list order, not sorted by time. Index 0 is the editor control, so the topmost row has
        /// no previous row and returns.
        /// </summary>
        private void click_PreviousKey(object sender, RoutedEventArgs e)
        {
            var keyframePoint = getContextParent(sender) as KeyframePoint;
            var keyframePoints = keyframePoint.Parent as StackPanel;
            var keyframeGrid = keyframePoints.Parent as Grid;
            int index = KeyframeEditor.Children.IndexOf(keyframeGrid) - 1;
            KeyframePoint firstKeyframe = null;
            if (index > 0)
            {
                var upperKeyframeGrid = KeyframeEditor.Children[index] as Grid;
                var upperKeyframePoints = upperKeyframeGrid.Children[0] as StackPanel;
                firstKeyframe = upperKeyframePoints.Children[0] as KeyframePoint;
            }
            else return;


            TimeCursor.Ticks.Add(firstKeyframe.Ticks.Last());
            SetTimelineCursor();
        }

        /// <summary>
        /// Jumps to the first point of the row below in list order. The last row has no next row
        /// and returns.
        /// </summary>
        private void click_NextKey(object sender, RoutedEventArgs e)
        {
            var keyframePoint = getContextParent(sender) as KeyframePoint;
            var keyframePoints = keyframePoint.Parent as StackPanel;
            var keyframeGrid = keyframePoints.Parent as Grid;
            int index = KeyframeEditor.Children.IndexOf(keyframeGrid) + 1;
            KeyframePoint firstKeyframe = null;
            if (index < KeyframeEditor.Children.Count)
            {
                var nextKeyframeGrid = KeyframeEditor.Children[index] as Grid;
                var nextKeyframePoints = nextKeyframeGrid.Children[0] as StackPanel;
                firstKeyframe = nextKeyframePoints.Children[0] as KeyframePoint;
            }
            else return;

            TimeCursor.Ticks.Add(firstKeyframe.Ticks.Last());
            SetTimelineCursor();
        }

        /// <summary>
        /// Removes the whole row (all four points) that holds the clicked point, then re-evaluates
        /// the go-to items for the rows that remain.
        /// </summary>
        private void click_DeleteKey(object sender, RoutedEventArgs e)
        {
            var keyframePoint = getContextParent(sender) as KeyframePoint;
            var keyframePoints = keyframePoint.Parent as StackPanel;
            var keyframeGrid = keyframePoints.Parent as Grid;
            KeyframeEditor.Children.Remove(keyframeGrid);
            EnableGoToKeyOptions();
        }

        /// <summary>
        /// With exactly one row, disables previous/next on its first point only. In every other
        /// case it enables them on all points of all rows. With no rows left, GetRange(1, 0) is
        /// empty and nothing changes.
        /// </summary>
        private void EnableGoToKeyOptions(Grid grid = null)
        {
            if (KeyframeEditor.Children.Count == 2)
            {
                Grid keyframeGrid = KeyframeEditor.Children[1] as Grid;
                StackPanel keyframePoints = keyframeGrid.Children[0] as StackPanel;
                KeyframePoint keyframePoint = keyframePoints.Children[0] as KeyframePoint;
                (keyframePoint.ContextMenu.Items[0] as MenuItem).IsEnabled = false;
                (keyframePoint.ContextMenu.Items[1] as MenuItem).IsEnabled = false;
            }
            else
            {
                // The copy into a list lets GetRange skip the editor control at index 0.
                var keyframeGrids = KeyframeEditor.Children.Cast<UIElement>().ToList().GetRange(1, KeyframeEditor.Children.Count - 1);
                foreach (Grid keyframeGrid in keyframeGrids)
                {
                    StackPanel keyframePoints = keyframeGrid.Children[0] as StackPanel;
                    foreach (KeyframePoint keyframePoint in keyframePoints.Children)
                    {
                        (keyframePoint.ContextMenu.Items[0] as MenuItem).IsEnabled = true;
                        (keyframePoint.ContextMenu.Items[1] as MenuItem).IsEnabled = true;
                    }
                }
            }
        }

        /// <summary>
        /// A menu item's parent ContextMenu records the element it opened on, which is the
        /// KeyframePoint that owns the menu.
        /// </summary>
        private UIElement getContextParent(object sender)
        {
            return ((sender as MenuItem).Parent as ContextMenu).PlacementTarget;
        }
        #endregion
        #endregion

        #region eventhandler
        /// <summary>
        /// Whether the field holds what Double.Parse reads; a field being typed may hold "" or "-".
        /// </summary>
        private static bool IsNumber(TextBox field)
        {
            // The styles and culture match what Double.Parse with InvariantCulture accepts, so a
            // true result means a later invariant parse of the same text cannot fail.
            return Double.TryParse(field.Text, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out _);
        }

        /// <summary>
        /// Handles edits to either duration field. Whichever field sent the event supplies the
        /// value, the other field copies it, and end becomes start + duration: start 5 with
        /// duration 20 gives end 25. Only the non-preset branch pushes the new end into the bar,
        /// editor and cursor.
        /// </summary>
        private void textChanged_duration(object sender, RoutedEventArgs e)
        {
            if (durationfield != null && endfield != null)
            {
                // The sender's text is the duration that both fields take.
                if (IsNumber(sender as TextBox) && IsNumber(startfield) && IsNumber(endfield))
                {
                    if ((sender as TextBox).Name == "durationpreset")
                    {
                        durationfield.Text = durationpreset.Text;
                        // The preset branch only syncs the texts; the ranges are updated by
                        // whatever handles the durationfield and endfield changes.
                        endfield.Text = (Double.Parse(startfield.Text, CultureInfo.InvariantCulture) + Double.Parse(durationfield.Text, CultureInfo.InvariantCulture)).ToString();
                    }
                    else
                    {
                        durationpreset.Text = durationfield.Text;
                        endfield.Text = (Double.Parse(startfield.Text, CultureInfo.InvariantCulture) + Double.Parse(durationfield.Text, CultureInfo.InvariantCulture)).ToString();
                        AnimatorBarTickBar.Maximum = Double.Parse(endfield.Text, CultureInfo.InvariantCulture);
                        KeyframeEditor keyframeEditor = KeyframeEditor.Children[0] as KeyframeEditor;
                        keyframeEditor.Maximum = Double.Parse(endfield.Text, CultureInfo.InvariantCulture);
                        // Duration is truncated to whole units: 20.7 becomes 20.
                        keyframeEditor.Duration = (int)Double.Parse(durationfield.Text, CultureInfo.InvariantCulture);
                        TimeCursor.Maximum = Double.Parse(endfield.Text, CultureInfo.InvariantCulture);
                        // Point maxima are refreshed only when a trim is non-zero; otherwise the
                        // points keep their current range.
                        if (KeyframeEditor.Children.Count > 1 && (keyframeEditor.TrimmEnd != 0 || keyframeEditor.TrimmStart != 0))
                        {
                            var keyframeGrids = KeyframeEditor.Children.Cast<UIElement>().ToList().GetRange(1, KeyframeEditor.Children.Count - 1);
                            foreach (Grid keyframeGrid in keyframeGrids)
                            {
                                var keyframePoints = keyframeGrid.Children[0] as StackPanel;
                                foreach (KeyframePoint keyframe in keyframePoints.Children)
                                {
                                    keyframe.Maximum = Double.Parse(endfield.Text, CultureInfo.InvariantCulture);
                                }
                            }
                        }
                    }

                    if (timeline != null)
                    {
                        if (timeline.selectedTracks.Count > 0)
                        {
                            // Truncated like the editor's Duration above.
                            timeline.selectedTracks.First().Duration = (int)Double.Parse(durationfield.Text, CultureInfo.InvariantCulture);
                            // The first selected track gets the new duration and is re-placed at
                            // the start time by appending that tick.
                            timeline.selectedTracks.First().Ticks.Add(Double.Parse(startfield.Text, CultureInfo.InvariantCulture));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Keeps start fixed and derives the duration: start 5 and end 30 give 25. The new end then
        /// bounds the bar, the editor, the cursor and, when trimmed, the points.
        /// </summary>
        private void textChanged_end(object sender, RoutedEventArgs e)
        {
            if (durationfield != null)
            {
                if (IsNumber(durationfield) && IsNumber(startfield) && IsNumber(endfield))
                {
                    durationfield.Text = (Double.Parse(endfield.Text, CultureInfo.InvariantCulture) - Double.Parse(startfield.Text, CultureInfo.InvariantCulture)).ToString();
                    AnimatorBarTickBar.Maximum = Double.Parse(endfield.Text, CultureInfo.InvariantCulture);
                    KeyframeEditor keyframeEditor = KeyframeEditor.Children[0] as KeyframeEditor;
                    keyframeEditor.Maximum = Double.Parse(endfield.Text, CultureInfo.InvariantCulture);
                    TimeCursor.Maximum = Double.Parse(endfield.Text, CultureInfo.InvariantCulture);
                    if (KeyframeEditor.Children.Count > 1 && (keyframeEditor.TrimmEnd != 0 || keyframeEditor.TrimmStart != 0))
                    {
                        var keyframeGrids = KeyframeEditor.Children.Cast<UIElement>().ToList().GetRange(1, KeyframeEditor.Children.Count - 1);
                        foreach (Grid keyframeGrid in keyframeGrids)
                        {
                            var keyframePoints = keyframeGrid.Children[0] as StackPanel;
                            foreach (KeyframePoint keyframe in keyframePoints.Children)
                            {
                                keyframe.Maximum = Double.Parse(endfield.Text, CultureInfo.InvariantCulture);

                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Keeps the duration fixed and moves the end with the start: start 5 and duration 20 give
        /// end 25. The new start bounds the lower edges. It expects timeline to be set and to have
        /// at least one selected track.
        /// </summary>
        private void textChanged_start(object sender, RoutedEventArgs e)
        {
            if (durationfield != null)
            {
                if (IsNumber(durationfield) && IsNumber(startfield) && IsNumber(endfield))
                {
                    endfield.Text = (Double.Parse(startfield.Text, CultureInfo.InvariantCulture) + Double.Parse(durationfield.Text, CultureInfo.InvariantCulture)).ToString();
                    AnimatorBarTickBar.Minimum = Double.Parse(startfield.Text, CultureInfo.InvariantCulture);
                    KeyframeEditor keyframeEditor = KeyframeEditor.Children[0] as KeyframeEditor;
                    keyframeEditor.Minimum = Double.Parse(startfield.Text, CultureInfo.InvariantCulture);
                    TimeCursor.Minimum = Double.Parse(startfield.Text, CultureInfo.InvariantCulture);
                    if (KeyframeEditor.Children.Count > 1 && (keyframeEditor.TrimmEnd != 0 || keyframeEditor.TrimmStart != 0))
                    {
                        var keyframeGrids = KeyframeEditor.Children.Cast<UIElement>().ToList().GetRange(1, KeyframeEditor.Children.Count - 1);
                        foreach (Grid keyframeGrid in keyframeGrids)
                        {
                            var keyframePoints = keyframeGrid.Children[0] as StackPanel;
                            foreach (KeyframePoint keyframe in keyframePoints.Children)
                            {
                                keyframe.Minimum = Double.Parse(startfield.Text, CultureInfo.InvariantCulture);

                            }
                        }
                    }

                    // The first selected track is re-placed at the new start by appending that
                    // tick.
                    timeline.selectedTracks.First().Ticks.Add(Double.Parse(startfield.Text, CultureInfo.InvariantCulture));
                }
            }
        }

        /// <summary>
        /// The Keyframes and F-Curve toggles act as a pair, with exactly one of them checked.
        /// </summary>
        private void click_Keyframes(object sender, RoutedEventArgs e)
        {
            keyframes.IsChecked = true;
            fcurve.IsChecked = false;
            ShowKeyframes();
        }

        private void click_FCurve(object sender, RoutedEventArgs e)
        {
            fcurve.IsChecked = true;
            keyframes.IsChecked = false;
            ShowFCurve();
        }

        /// <summary>
        /// Auto-keying and manual set-key exclude each other: checking auto-keying disables both
        /// set-key controls.
        /// </summary>
        private void click_AutoKeying(object sender, RoutedEventArgs e)
        {
            if ((sender as ToggleButton).IsChecked.Value)
                setkey.IsEnabled = setkeycontext.IsEnabled = false;
            else
                setkey.IsEnabled = setkeycontext.IsEnabled = true;
        }

        /// <summary>
        /// Opens the button's own context menu on a normal click, which offers the per-channel
        /// set-key choices.
        /// </summary>
        private void click_ShowKeyContext(object sender, RoutedEventArgs e)
        {
            (sender as Button).ContextMenu.IsOpen = true;
        }

        /// <summary>
        /// The plain button always keys both channels. Menu items key by their header string, and
        /// any other header shows the popup. The test compares the exact runtime type name.
        /// </summary>
        private void click_SetKey(object sender, RoutedEventArgs e)
        {
            if (sender.GetType().Name == "Button")
            {
                createKeyframePoint("Translate");
                createKeyframePoint("Rotate");
            }
            else
            {
                var contextMenuItem = sender as MenuItem;
                // Header is an object, so only string headers equal to these constants match a
                // case.
                switch (contextMenuItem.Header)
                {
                    case "All (default)":
                        createKeyframePoint("Translate");
                        createKeyframePoint("Rotate");
                        break;
                    case "Translation":
                        createKeyframePoint("Translate");
                        break;
                    case "Rotation":
                        createKeyframePoint("Rotate");
                        break;
                    default:
                        // warn user that interaction is not possible, due to production 
                        (((((Parent as Grid).Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).ShowPopup("Command not available!", "Funclionality of this prototype is limited. The command is not possible to perform, stick to the Test-case scenarios!");
                        break;
                }
            }
        }

        /// <summary>
        /// Toggles whose names contain "selection" belong to the other-object group and turn
        /// otheraxis on. Every other toggle belongs to the own-axis group, turns otheraxis off and
        /// resets its caption. Within each group only the clicked toggle stays checked.
        /// </summary>
        private void click_TargetAxis(object sender, RoutedEventArgs e)
        {
            var selectedOption = sender as ToggleButton;
            if (!selectedOption.Name.Contains("selection"))
            {
                foreach (ToggleButton t in axisOptions)
                {
                    if (t.Equals(selectedOption))
                        t.IsChecked = true;
                    else
                        t.IsChecked = false;
                }
                otheraxis.Content = "Choose another object's axis";
                otheraxis.IsChecked = false;
            }
            else
            {
                otheraxis.IsChecked = true;
                foreach (ToggleButton t in axisSelectionOptions)
                {
                    if (t.Equals(selectedOption))
                        t.IsChecked = true;
                    else
                        t.IsChecked = false;
                }
            }
        }

        /// <summary>
        /// Opens the axis picker as a modal step. It disables the timeline, explorer, property
        /// editor and toolbar and dims the scene; click_ConfirmSelection undoes all of it.
        /// </summary>
        private void click_ChooseAnotherAxis(object sender, RoutedEventArgs e)
        {
            presetview.Visibility = Visibility.Collapsed;
            axisselection.Visibility = Visibility.Visible;

            var mainWindow = ((((Parent as Grid).Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow;
            ToolBar.ToolBar toolbar = mainWindow.toolbar;
            PropertyEditor.PropertyEditor propertyEditor = mainWindow.propertyeditor;
            mainWindow.timelineXaml.IsEnabled
                = mainWindow.animationexplorer.IsEnabled
                = propertyEditor.IsEnabled
                = toolbar.IsEnabled
                = false;
            mainWindow.scene.Opacity = 0.5;
        }

        /// <summary>
        /// Returns from the picker. It clears the own-axis choices so the other-object axis
        /// applies, and it captions otheraxis from the checked picker toggle. The exclusive group
        /// means at most one caption is written.
        /// </summary>
        private void click_ConfirmSelection(object sender, RoutedEventArgs e)
        {
            foreach (ToggleButton t in axisOptions)
            {
                t.IsChecked = false;
            }
            presetview.Visibility = Visibility.Visible;
            axisselection.Visibility = Visibility.Collapsed;

            foreach (ToggleButton t in axisSelectionOptions)
            {
                if ((bool)t.IsChecked)
                    otheraxis.Content = "Sphere body - " + t.Content?.ToString() + " axis";
            }

            var mainWindow = ((((Parent as Grid).Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow;
            ToolBar.ToolBar toolbar = mainWindow.toolbar;
            PropertyEditor.PropertyEditor propertyEditor = mainWindow.propertyeditor;
            mainWindow.timelineXaml.IsEnabled
                = mainWindow.animationexplorer.IsEnabled
                = propertyEditor.IsEnabled
                = toolbar.IsEnabled
                = true;
            mainWindow.scene.Opacity = 1;
            mainWindow.SetScene("S_Unselected.png", true);
        }

        /// <summary>
        /// Keeps exactly one transition type checked.
        /// </summary>
        private void click_TransitionType(object sender, RoutedEventArgs e)
        {
            var selectedTransitionType = sender as ToggleButton;
            foreach (ToggleButton t in transitionOptions)
            {
                if (t.Equals(selectedTransitionType))
                    t.IsChecked = true;
                else
                    t.IsChecked = false;
            }
        }

        /// <summary>
        /// Mirrors the local cursor to the main timeline and to currentfield. With a main range of
        /// 0–100, a local time of -4 sends -1 and 120 sends 101, so the main cursor parks just
        /// outside its bar.
        /// </summary>
        private void SetTimelineCursor()
        {
            if (timeline != null)
            {
                // Both cursors count the same time, so the main one takes the local tick. Times
                // outside the main range get -1 or Maximum + 1.
                if (TimeCursor.Ticks.Last() < timeline.TimelineBarTickBar.Minimum)
                    timeline.TimeCursor.Ticks.Add(-1);
                else if (TimeCursor.Ticks.Last() > timeline.TimelineBarTickBar.Maximum)
                    timeline.TimeCursor.Ticks.Add(timeline.TimelineBarTickBar.Maximum + 1);
                else
                    timeline.TimeCursor.Ticks.Add(TimeCursor.Ticks.Last());
                // currentfield shows the local tick, which its handler reads back unchanged.
                currentfield.Text = TimeCursor.Ticks.Last().ToString();
            }
        }

        /// <summary>
        /// Alt plus wheel steps the cursor by one unit per 120-delta notch, clamped to the cursor's
        /// range: at tick 19 with maximum 20, a 240-delta scroll gives 21, which is clamped to 20.
        /// </summary>
        private void move_TimeCursor(object sender, MouseWheelEventArgs e)
        {
            if (Keyboard.IsKeyDown(Key.LeftAlt) || Keyboard.IsKeyDown(Key.RightAlt))
            {
                var value = TimeCursor.Ticks.Last() + (e.Delta / Mouse.MouseWheelDeltaForOneLine);
                if (value < TimeCursor.Minimum)
                    TimeCursor.Ticks.Add(TimeCursor.Minimum);
                else if (value > TimeCursor.Maximum)
                    TimeCursor.Ticks.Add(TimeCursor.Maximum);
                else
                    TimeCursor.Ticks.Add(value);
                SetTimelineCursor();
            }
        }

        /// <summary>
        /// Ends either drag and releases the capture taken on mouse down, so later moves go back to
        /// normal routing.
        /// </summary>
        private void up_TimelineOrTimecursor(object sender, MouseEventArgs e)
        {
            drag = null;
            cursor = null;
            AnimatorBar.ReleaseMouseCapture();
        }

        /// <summary>
        /// Decides whether a press grabs the cursor or pans the range, then captures the mouse so
        /// moves keep arriving outside the bar.
        /// </summary>
        private void down_TimelineOrTimecursor(object sender, MouseEventArgs e)
        {
            var animatorBar = sender as Grid;
            AnimatorBar bar = animatorBar.Children[0] as AnimatorBar;
            TimeCursor timeCursor = animatorBar.Children[1] as TimeCursor;

            offset = e.GetPosition(AnimatorBar);
            // Counts intervals across the range: 0–20 with frequency 1 gives 21, and because 20 is
            // an exact multiple it drops to 20. A range of 0–20.5 stays at 21.
            var ticks = (int)((timeCursor.Maximum - timeCursor.Minimum) / timeCursor.TickFrequency) + 1;
            if ((timeCursor.Maximum - timeCursor.Minimum) % timeCursor.TickFrequency == 0)
                ticks--;

            // Pixel distance from the press to the cursor. At width 540 with 20 intervals, each
            // unit is 27 px, so a cursor at tick 10 sits at 270 and presses from 268 to 272 grab
            // it.
            var cursorDistance = animatorBar.ActualWidth / ticks * (timeCursor.Ticks.Last() - timeCursor.Minimum) - offset.X;

            if (cursorDistance < 3 && cursorDistance > -3)
                cursor = timeCursor;
            else
                drag = bar;

            AnimatorBar.CaptureMouse();
        }

        /// <summary>
        /// While panning, pointer movement shifts the whole range by whole units, clamped so it
        /// never passes the start or end field; the span is kept. While dragging the cursor, it
        /// steps one unit at a time.
        /// </summary>
        private void move_TimelineOrTimecursor(object sender, MouseEventArgs e)
        {
            var animatorBar = sender as Grid;
            if (drag != null)
            {
                var changed = false;
                var span = drag.Maximum - drag.Minimum;
                Point pos = e.GetPosition(sender as IInputElement);
                // Dragging right reveals earlier times, so the range moves down, but only while it
                // is above the start field.
                if (pos.X > offset.X && drag.Minimum > Double.Parse(startfield.Text))
                {
                    var distance = pos.X - offset.X;
                    // Pixels become units and are rounded half to even: span 10, width 540 and an
                    // 81 px drag give 1.5, which rounds to 2, so 3–13 becomes 1–11.
                    var value = Math.Round((span / animatorBar.ActualWidth) * distance);
                    drag.Minimum = drag.Minimum - value;
                    drag.Maximum = drag.Maximum - value;
                    if (drag.Minimum < Double.Parse(startfield.Text))
                    {
                        // On overshoot the range is slid back so Minimum equals start with the
                        // same span.
                        drag.Maximum = drag.Maximum + Double.Parse(startfield.Text) - drag.Minimum;
                        drag.Minimum = Double.Parse(startfield.Text);
                    }
                    changed = true;
                }
                else if (pos.X < offset.X && drag.Maximum < Double.Parse(endfield.Text))
                {
                    var distance = offset.X - pos.X;
                    var value = Math.Round((span / animatorBar.ActualWidth) * distance);
                    drag.Minimum = drag.Minimum + value;
                    drag.Maximum = drag.Maximum + value;
                    if (drag.Maximum > Double.Parse(endfield.Text))
                    {
                        // On overshoot past the end the range is slid back so Maximum equals end
                        // with the same span.
                        drag.Minimum = drag.Minimum - (drag.Maximum - Double.Parse(endfield.Text));
                        drag.Maximum = Double.Parse(endfield.Text);
                    }
                    changed = true;
                }
                if (changed)
                {
                    // Same propagation as zoom_Timeline, except that StartOffset is not updated
                    // here.
                    KeyframeEditor keyframeEditor = KeyframeEditor.Children[0] as KeyframeEditor;
                    keyframeEditor.Minimum = drag.Minimum;
                    keyframeEditor.Maximum = drag.Maximum;
                    TimeCursor cursor = AnimatorBar.Children[1] as TimeCursor;
                    cursor.Minimum = drag.Minimum;
                    cursor.Maximum = drag.Maximum;
                    for (int i = 1; i < KeyframeEditor.Children.Count; i++)
                    {
                        Grid keyframeGrid = KeyframeEditor.Children[i] as Grid;
                        StackPanel keyframePoints = keyframeGrid.Children[0] as StackPanel;

                        foreach (KeyframePoint k in keyframePoints.Children)
                        {
                            k.Minimum = drag.Minimum;
                            k.Maximum = drag.Maximum;
                        }
                    }
                }
                // The offset resets after every event, so a move of less than half a unit per
                // event rounds to zero and is dropped.
                offset = pos;
            }
            else if (cursor != null)
            {
                // Interval count as in the mouse-down handler, giving the pixel width of one unit.
                var ticks = (int)((cursor.Maximum - cursor.Minimum) / cursor.TickFrequency) + 1;
                if ((cursor.Maximum - cursor.Minimum) % cursor.TickFrequency == 0)
                    ticks--;
                Point pos = e.GetPosition(sender as IInputElement);
                var distance = pos.X - offset.X;
                // The cursor steps one unit once the pointer has moved more than one unit's width.
                // The offset resets only when a step happens, so slow movement accumulates, and at
                // most one step happens per event.
                if (distance > animatorBar.ActualWidth / ticks && cursor.Ticks.Last() < cursor.Maximum)
                {
                    cursor.Ticks.Add(cursor.Ticks.Last() + 1);
                    offset = pos;
                }
                else if (distance < -animatorBar.ActualWidth / ticks && cursor.Ticks.Last() > cursor.Minimum)
                {
                    cursor.Ticks.Add(cursor.Ticks.Last() - 1);
                    offset = pos;
                }
                // Runs on every move event while the cursor is held, even when no step was taken.
                SetTimelineCursor();
            }


        }
        #endregion
    }
}
