/*
 * Runs the timeline panel of the animation editor. Menu items add tracks, each made of a name
 * label in an expander and a TrackBar in its own Grid row in TrackEditor. Mouse handlers select,
 * move, resize and trim those bars, and pan or zoom the visible tick range. A background loop
 * plays by stepping the time cursor, and every cursor change is copied to the Animator's cursor
 * and fields. Label i in trackStack matches TrackEditor.Children[i + 1], because child 0 of
 * TrackEditor is the tick scale. Positions are stored by appending to a Ticks collection, and
 * Ticks.Last() is always read as the current value.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using Prototype.Components.TipWindow;
using Prototype.Components.SceneExplorer;
using Prototype.Components.Animator;

namespace Prototype.Components.Timeline {
    /// <summary>
    /// Interaktionslogik für Timeline.xaml
    /// </summary>
    public partial class Timeline : UserControl {
        /// <summary>
        /// Tracks highlighted as selected. click_TrackBar restores their colours and empties the
        /// list unless Left Ctrl is held, then appends the clicked track.
        /// </summary>
        public List<TrackBar> selectedTracks = new List<TrackBar>();
        /// <summary>
        /// Pointer position at the last mouse-down or the last one-tick step. Move handlers measure
        /// the drag from here and reset it after each step, so each further step needs another full
        /// tick width of travel.
        /// </summary>
        private Point offset;
        /// <summary>
        /// drag and cursor: down_TimelineOrTimecursor sets exactly one of them,
        /// move_TimelineOrTimecursor acts on whichever is set, and up_TimelineOrTimecursor clears
        /// both.
        /// </summary>
        private TimelineBar drag = null;
        private TimeCursor cursor = null;
        /// <summary>
        /// trackMove and trackExtend: down_TrackBar sets one of them and up_TrackBar clears both;
        /// while trackExtend is set, extendEnd tells whether the end edge (true) or the start edge
        /// (false) is being dragged.
        /// </summary>
        private TrackBar trackMove = null;
        private TrackBar trackExtend = null;
        private bool extendEnd = false;
        /// <summary>
        /// Cleared by pause, start and end before they cancel; the play loop's UI step only
        /// advances or wraps the cursor while this is true.
        /// </summary>
        private bool isPlaying = false;
        private Expander objectExpander = null;
        private StackPanel trackStack = null;
        private Animator.Animator animator = null;
        private TipWindow.TipWindow tipWindow = null;
        private SceneExplorer.SceneExplorer sceneExplorer = null;
        /// <summary>
        /// Only ever increases, so a label number is never reused after a track is deleted.
        /// </summary>
        private int trackCounter = 0;
        /// <summary>
        /// A new source is created by each play call and disposed when that call's loop ends;
        /// pause, start and end cancel it.
        /// </summary>
        private CancellationTokenSource _pauser;

        public Timeline() {
            InitializeComponent();
        }

        /// <summary>
        /// Adds one track for the clicked menu item. It writes the label first and the bar second,
        /// so createTrackBar sees the new label already counted in trackStack.
        /// </summary>
        public void click_AddTrack(object sender, RoutedEventArgs routedEventArgs) {
            // trackStack is null on the first add and after the last track is deleted; in both
            // cases the sibling panels are looked up again.
            if(trackStack == null) {
                trackStack = new StackPanel();
                trackStack.Orientation = Orientation.Vertical;
                // Walks five Parent levels, so the control must sit inside four nested Grids
                // directly under MainWindow.
                animator = (((((this.Parent as Grid).Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).animatorXaml;
                sceneExplorer = (((((this.Parent as Grid).Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).sceneexplorer;
                tipWindow = (((((this.Parent as Grid).Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).tipwindow;
            }

            animator.IsEnabled = true;
            var btn = sender as MenuItem;
            // The label uses the first word of the header, e.g. "Custom animation" gives
            // "Custom-track1" on the first add.
            createTrackLabel(btn.Header.ToString().Split(' ')[0]);
            if(btn.Header.ToString() == "Custom animation") {
                animator.keyframes.IsChecked = true;
                animator.keyframes.IsEnabled = true;
                animator.fcurve.IsEnabled = true;
                // New custom tracks are 20 ticks long.
                createTrackBar(20, "\uE1CE", "Custom animation");
                animator.ShowKeyframes();
                if(tipWindow != null) {
                    tipWindow.SetTipWindowContent(btn.Header.ToString(), "Moving in time of the track and transforming the object the animation is created. Keyframes can be captured using the Auto-keying option or the manual keying.", string.Empty);
                }
            } else {
                string icon = string.Empty;
                if(btn.Header.ToString().Contains("Move")) {
                    icon = "\uECE9";
                    createTrackBar(20, icon, "Move");
                } else if(btn.Header.ToString().Contains("Scale")) {
                    icon = "\uF617";
                    createTrackBar(20, icon, "Scale horizontally");
                }
                // Preset tracks switch the animator out of keyframe mode and show the preset
                // fields for this header.
                animator.keyframes.IsChecked = false;
                animator.ShowPresetAnimation(btn.Header.ToString());
                if(tipWindow != null) {
                    tipWindow.SetTipWindowContent(btn.Header.ToString(), "Setup the preset animation using the Animator input fields. For additional adjustment the Keyframe view, or the F-curve view can be used.", string.Empty);
                }
            }

            // The expander is inserted at index 0 of TrackPanel, and click_DeleteTrack reads it
            // back from TrackPanel.Children[0].
            if(objectExpander == null) {
                objectExpander = new Expander();
                objectExpander.Header = "Cube body";
                objectExpander.IsExpanded = true;
                objectExpander.VerticalAlignment = VerticalAlignment.Top;
                TrackPanel.Children.Insert(0, objectExpander);
            }
            objectExpander.Content = trackStack;
            //change visibility of animations sceneexplorerlabel to true
            sceneExplorer.animationlabel.Visibility = Visibility.Visible;

        }
        /// <summary>
        /// Returns the control that opened the context menu. For the track menus built in
        /// createTrackBar, this is the TrackBar itself.
        /// </summary>
        private UIElement getContextParent(object sender) {
            return ((sender as MenuItem).Parent as ContextMenu).PlacementTarget;
        }

        /// <summary>
        /// Steps the time cursor one tick every 100 ms on a worker thread until it passes the end
        /// of the visible range or is cancelled. It then swaps the play and pause buttons back.
        /// </summary>
        private async void play(object sender, RoutedEventArgs e) {
            PlayButton.Visibility = Visibility.Hidden;
            PauseButton.Visibility = Visibility.Visible;
            _pauser = new CancellationTokenSource();
            await Task.Run(() => {
                // Cancellation is checked at the top of each pass, so the loop restores the
                // buttons and exits on the pass after a Cancel.
                while(true) {
                    if(_pauser.Token.IsCancellationRequested) {
                        // Dispatcher.Invoke blocks the worker until the UI thread has run the
                        // step, so UI updates never pile up.
                        Application.Current.Dispatcher.Invoke(() => {
                            PauseButton.Visibility = Visibility.Hidden;
                            PlayButton.Visibility = Visibility.Visible;
                        });
                        break;
                    }
                    isPlaying = true;
                    Thread.Sleep(100);
                    Application.Current.Dispatcher.Invoke(() => {
                        double last = TimeCursor.Ticks.Last();
                        // With Minimum 0 and Maximum 100, the cursor keeps stepping while the last
                        // tick is below 101. After that it is set back to 0 and the loop cancels
                        // itself.
                        if((last - TimeCursor.Minimum) < (TimeCursor.Maximum + 1) && isPlaying) {
                            TimeCursor.Ticks.Add(TimeCursor.Ticks.Last() + 1);
                            if(animator != null) {//if there is an animator
                                SetAnimatorCursor();
                            }
                        } else {
                            if(isPlaying == true) {
                                isPlaying = false;
                                TimeCursor.Ticks.Add(0);
                                _pauser.Cancel();
                            }
                        }
                    });
                }
            });

            // Reached only after the loop has broken out, so no pass uses the source after it is
            // disposed.
            _pauser.Dispose();
        }
        /// <summary>
        /// Stops playback; the running loop notices the cancellation within one 100 ms pass and
        /// restores the buttons.
        /// </summary>
        private void pause(object sender, RoutedEventArgs e) {
            isPlaying = false;
            _pauser.Cancel();
        }
        /// <summary>
        /// Stops playback if needed and puts the cursor on tick 0. The value is copied straight to
        /// the animator cursor, without the range clamping that SetAnimatorCursor applies.
        /// </summary>
        private void start(object sender, RoutedEventArgs e) {
            if(isPlaying) {
                isPlaying = false;
                _pauser.Cancel();
            }
            Thread.Sleep(100);
            TimeCursor.Ticks.Add(0);
            if(animator != null) {
                animator.TimeCursor.Ticks.Add(TimeCursor.Ticks.Last());
            }
        }
        private void end(object sender, RoutedEventArgs e) {
            if(isPlaying) {
                isPlaying = false;
                _pauser.Cancel();
            }
            Thread.Sleep(100);
            // Tick 100 is the upper bound that the zoom and pan handlers allow for the visible
            // range.
            TimeCursor.Ticks.Add(100);
            if(animator != null) {
                animator.TimeCursor.Ticks.Add(TimeCursor.Ticks.Last());
            }
        }
        private void click_OpenAddTrackContext(object sender, RoutedEventArgs e) {
            (sender as Button).ContextMenu.IsOpen = true;
        }
        /// <summary>
        /// Moves the time cursor to the start tick of the track whose menu was used.
        /// </summary>
        private void click_TrackBeginning(object sender, RoutedEventArgs e) {
            var track = getContextParent(sender) as TrackBar;
            TimeCursor.Ticks.Add(track.Ticks.Last());
            if(animator != null) {//if there is an animator
                SetAnimatorCursor();
            }
        }
        /// <summary>
        /// Moves the cursor to the track's end, e.g. start 10 with duration 20 gives tick 30.
        /// </summary>
        private void click_TrackEnd(object sender, RoutedEventArgs e) {
            TrackBar track = getContextParent(sender) as TrackBar;
            TimeCursor.Ticks.Add(track.Ticks.Last() + track.Duration);
            if(animator != null) {//if there is an animator
                SetAnimatorCursor();
            }
        }

        /// <summary>
        /// Removes the track row and its label, resets the animator views, and shifts every later
        /// row up to fill the gap.
        /// </summary>
        private void click_DeleteTrack(object sender, RoutedEventArgs routedEventArgs) {
            TrackBar track = getContextParent(sender) as TrackBar;
            Grid grid = track.Parent as Grid;
            Grid parentGrid = grid.Parent as Grid;
            // The index counts the tick scale at position 0, so label index is one less.
            int index = parentGrid.Children.IndexOf(grid);
            parentGrid.Children.RemoveAt(index); //remove track
            ((TrackPanel.Children[0] as Expander).Content as StackPanel).Children.RemoveAt(index - 1); //remove Label
            //if last track
            if((((TrackPanel.Children[0] as Expander).Content as StackPanel).Children.Count) < 1) {
                TrackPanel.Children.RemoveAt(0); //remove expander
                objectExpander = null;
                trackStack = null;
            }
            // Keeps only the first child, which other methods read as the KeyframeEditor.
            animator.KeyframeEditor.Children.RemoveRange(1, animator.KeyframeEditor.Children.Count - 1);
            animator.translationexpander.IsExpanded = false;
            animator.rotationexpander.IsExpanded = false;
            // Called with the same menu item as sender, so getContextParent again finds the
            // deleted track and any trimming on it is undone.
            click_RevertTrimm(sender, new MouseEventArgs(Mouse.PrimaryDevice, DateTime.Now.Year));
            animator.presetview.Visibility = Visibility.Hidden;
            animator.keyframeview.Visibility = Visibility.Hidden;
            animator.fcurveview.Visibility = Visibility.Hidden;
            // After the removal, the following grids have shifted down into index. Each one moves
            // up one 30 px row and is re-selected so its colour matches its new overlap state.
            for(int i = index; i < parentGrid.Children.Count; i++) {//refresh positions of the following tracks
                Grid trackGrid = parentGrid.Children[i] as Grid;
                TrackBar editBarTrack = trackGrid.Children[0] as TrackBar;
                editBarTrack.Offset -= 30;
                if(editBarTrack.TrackType == track.TrackType) {
                    editBarTrack.Overlaping = false;
                }
                click_TrackBar(trackGrid, new MouseEventArgs(Mouse.PrimaryDevice, DateTime.Now.Year));
            }
            if(trackStack == null) {
                sceneExplorer.animationlabel.Visibility = Visibility.Hidden;
            }
        }

        /// <summary>
        /// Appends a label row holding a visibility toggle and a numbered name, e.g. "Move-track3".
        /// </summary>
        private void createTrackLabel(string type) {
            trackCounter++;

            StackPanel label = new StackPanel() {
                Orientation = Orientation.Horizontal
            };
            // The toggle starts checked to match the visible bar; its Checked and Unchecked events
            // drive click_showTrack and click_hideTrack.
            ToggleButton show = new ToggleButton() {
                Content = "\uE890",
                FontFamily = new FontFamily("Segoe MDL2 Assets"),
                IsChecked = true,
                Width = 18,
                Height = 18
            };
            Label trackName = new Label() {
                Content = (type + "-track" + trackCounter.ToString()),
            };
            show.Checked += click_showTrack;
            show.Unchecked += click_hideTrack;
            label.Children.Add(show);
            label.Children.Add(trackName);
            trackStack.Children.Add(label);
        }
        /// <summary>
        /// Finds the position of the toggle's label row in trackStack and makes the bar Grid at
        /// that position plus one visible, since TrackEditor child 0 is the tick scale.
        /// </summary>
        private void click_showTrack(object sender, RoutedEventArgs e) {
            var toggle = sender as ToggleButton;
            var label = (toggle.Parent as StackPanel).Children[1] as Label;
            label.Foreground = new SolidColorBrush(Colors.Black);
            var stackPanel = label.Parent as StackPanel;
            var parent = stackPanel.Parent as StackPanel;
            int index = parent.Children.IndexOf(label.Parent as StackPanel);
            Grid trackGrid = TrackEditor.Children[index + 1] as Grid;
            trackGrid.Visibility = Visibility.Visible;
        }
        /// <summary>
        /// Hides the bar Grid that matches this label row, using the same plus-one index as
        /// click_showTrack, and greys the name.
        /// </summary>
        private void click_hideTrack(object sender, RoutedEventArgs e) {
            var toggle = sender as ToggleButton;
            var label = (toggle.Parent as StackPanel).Children[1] as Label;
            label.Foreground = new SolidColorBrush(Colors.Gray);
            var stackPanel = label.Parent as StackPanel;
            var parent = stackPanel.Parent as StackPanel;
            int index = parent.Children.IndexOf(label.Parent as StackPanel);
            Grid trackGrid = TrackEditor.Children[index + 1] as Grid;
            trackGrid.Visibility = Visibility.Collapsed;
        }

        /// <summary>
        /// Marks a track as overlapping when a track of the same type above it covers any of its
        /// ticks, and recolours it through click_TrackBar.
        /// </summary>
        private void HighlightAnimationOverlap(Grid currentTrackGrid) {
            List<UIElement> grids = TrackEditor.Children.Cast<UIElement>().Skip(1).ToList(); // 1. grid ist die timeline bar
            TrackBar currentTrack = currentTrackGrid.Children[0] as TrackBar;
            string trackType = currentTrack.TrackType;

            // Walks upward from the row just above the current one, so only tracks listed earlier
            // are compared.
            for(int i = grids.IndexOf(currentTrackGrid) - 1; i >= 0; i--) {
                TrackBar trackBar = (grids[i] as Grid).Children[0] as TrackBar;
                if(trackType == trackBar.TrackType) {
                    // Example: a track above at start 10 with duration 20 spans 10 to 30. A
                    // current start of 25 overlaps through the first pair of tests. A start of 5
                    // with duration 10 ends at 15 and overlaps through the second pair.
                    if((currentTrack.Ticks.Last() >= trackBar.Ticks.Last()) && (currentTrack.Ticks.Last() < (trackBar.Ticks.Last() + trackBar.Duration)) || (currentTrack.Ticks.Last() < trackBar.Ticks.Last())
                        && (currentTrack.Ticks.Last() + currentTrack.Duration) > trackBar.Ticks.Last()) { //overlap from both sides
                        currentTrack.ToolTip = new ToolTip { Content = "Tracks of the same type can not overlap! The top most track will be performed." };
                        currentTrack.Overlaping = true;
                    } else {
                        currentTrack.ToolTip = null;
                        currentTrack.Overlaping = false;
                    }
                    click_TrackBar(currentTrackGrid, new MouseEventArgs(Mouse.PrimaryDevice, DateTime.Now.Year));
                    // One overlap is enough: a track further up must not clear it again.
                    if(currentTrack.Overlaping) {
                        break;
                    }
                }
            }
        }
        /// <summary>
        /// Builds one track row: a Grid that takes the mouse handlers, holding a TrackBar with its
        /// context menu. The new row is selected, the animator fields are filled, and the overlap
        /// check runs.
        /// </summary>
        private void createTrackBar(int duration, string symbol, string trackType) {
            Grid grid = new Grid();
            grid.PreviewMouseUp += up_TrackBar;
            grid.PreviewMouseLeftButtonDown += down_TrackBar;
            grid.PreviewMouseMove += move_extend_TrackBar;
            TrackBar editBar = new TrackBar() {
                Fill = new SolidColorBrush(Colors.LightBlue),
                Maximum = 100,
                Minimum = 0,
                TickFrequency = 1,
                Ticks = { TimeCursor.Ticks.Last() },
                Visibility = Visibility.Visible
            };
            //Contextmenu
            ContextMenu contextMenu = new ContextMenu();
            MenuItem goToBeginning = new MenuItem() { Header = "Go to beginning" };
            MenuItem goToEnd = new MenuItem() { Header = "Go to end" };
            MenuItem save = new MenuItem() { Header = "Save as Asset" };
            MenuItem copy = new MenuItem() { Header = "Copy" };
            MenuItem delete = new MenuItem() { Header = "Delete" };
            MenuItem reverse = new MenuItem() { Header = "Reverse animation" };
            MenuItem confirmTrimm = new MenuItem() { Header = "Confirm trimming", IsEnabled = false };
            MenuItem revertTrimm = new MenuItem() { Header = "Revert trimming", IsEnabled = false };
            goToBeginning.Click += click_TrackBeginning;
            goToEnd.Click += click_TrackEnd;
            save.Click += click_Save;
            delete.Click += click_DeleteTrack;
            confirmTrimm.Click += click_ConfirmTrimm;
            revertTrimm.Click += click_RevertTrimm;
            contextMenu.Items.Add(goToBeginning);
            contextMenu.Items.Add(goToEnd);
            contextMenu.Items.Add(new Separator());
            contextMenu.Items.Add(save);
            contextMenu.Items.Add(copy);
            contextMenu.Items.Add(delete);
            contextMenu.Items.Add(reverse);
            contextMenu.Items.Add(new Separator());
            contextMenu.Items.Add(confirmTrimm);
            contextMenu.Items.Add(revertTrimm);
            editBar.ContextMenu = contextMenu;

            editBar.Duration = duration;
            editBar.Symbol = symbol;
            editBar.TrackType = trackType;
            // The label for this track already exists, so the first track gets 30 added to its
            // Offset and the second gets 60: one 30 px row per label.
            if(trackStack.Children.Count >= 1) {
                editBar.Offset += trackStack.Children.Count * 30;
            }
            grid.Children.Add(editBar);
            TrackEditor.Children.Add(grid);
            click_TrackBar(grid, new MouseEventArgs(Mouse.PrimaryDevice, DateTime.Now.Year));
            animator.startfield.Text = editBar.Ticks.Last().ToString();
            animator.durationfield.Text = editBar.Duration.ToString();
            HighlightAnimationOverlap(grid);
        }

        /// <summary>
        /// Ends any move or resize, restores the pointer, releases capture, and checks overlap
        /// again at the new position.
        /// </summary>
        private void up_TrackBar(object sender, MouseEventArgs e) {
            Mouse.OverrideCursor = null;
            trackExtend = null;
            trackMove = null;
            (sender as Grid).ReleaseMouseCapture();
            HighlightAnimationOverlap(sender as Grid);
        }

        /// <summary>
        /// Shows a modal dialog with a title box; the Save button is a cancel button, so clicking
        /// it closes the dialog.
        /// </summary>
        private void click_Save(object sender, RoutedEventArgs e) {
            Window saveWindow = new Window() {
                Title = "Save as Asset",
                Width = 350,
                Height = 250
            };
            StackPanel panel = new StackPanel() {
                Orientation = Orientation.Vertical,
                VerticalAlignment = VerticalAlignment.Center
            };
            panel.Children.Add(new Label() { Content = "Asset title:" });
            panel.Children.Add(new TextBox() { Text = "Track.animation" });
            panel.Children.Add(new Button() { Content = "Save", IsCancel = true });
            saveWindow.Content = panel;
            saveWindow.ShowDialog();
        }

        /// <summary>
        /// Selects the track in the given row. It colours the track cyan, or coral when it
        /// overlaps, updates the tip text and switches the animator view to match the track type.
        /// </summary>
        private void click_TrackBar(object sender, MouseEventArgs e) {
            //reset all to default color if key not pressed
            if(!Keyboard.IsKeyDown(Key.LeftCtrl) && selectedTracks.Count != 0) {
                foreach(TrackBar track in selectedTracks) {
                    if(track.Overlaping == false) {
                        track.Fill = new SolidColorBrush(Colors.LightBlue);
                    } else {
                        track.Fill = new SolidColorBrush(Colors.LightCoral);
                    }
                }
                selectedTracks.Clear();
            } else if(Keyboard.IsKeyDown(Key.LeftCtrl) && selectedTracks.Count != 0) {

            };

            var trackGrid = sender as Grid;
            TrackBar currentTrack = trackGrid.Children[0] as TrackBar;
            if(!currentTrack.Overlaping) {
                currentTrack.Fill = new SolidColorBrush(Colors.Cyan);
                if(tipWindow != null) {
                    switch(currentTrack.TrackType) {
                        case "Custom animation":
                            tipWindow.SetTipWindowContent(currentTrack.TrackType, "Moving in time of the track and transforming the object the animation is created. Keyframes can be captured using the Auto-keying option or the manual keying.", string.Empty);
                            break;
                        default:
                            tipWindow.SetTipWindowContent(currentTrack.TrackType, "Setup the preset animation using the Animator input fields. For additional adjustment the Keyframe view, or the F-curve view can be used.", string.Empty);
                            break;
                    }
                }
            } else {
                currentTrack.Fill = new SolidColorBrush(Colors.Coral);
                tipWindow.SetTipWindowContent(currentTrack.TrackType, "Tracks of the same type can not overlap! The top most track will be performed.", string.Empty);
            }

            animator.IsEnabled = true;
            // Tracks typed "Custom animation" open the keyframe view; all others open the preset
            // view for their type.
            if(currentTrack.TrackType.Contains("Custom")) {
                animator.ShowKeyframes();
            } else {
                animator.ShowPresetAnimation(currentTrack.TrackType);
            }
            //save last track
            selectedTracks.Add(currentTrack);
        }

        /// <summary>
        /// On mouse-down, selects the track and decides between resizing and moving. A press within
        /// 3 px of either edge resizes; anywhere else moves.
        /// </summary>
        private void down_TrackBar(object sender, MouseEventArgs e) {
            click_TrackBar(sender, e);
            var trackGrid = sender as Grid;
            TrackBar track = trackGrid.Children[0] as TrackBar;
            offset = e.GetPosition(TrackEditor);

            // count is the number of tick steps in the range: 0 to 100 with frequency 1 gives 101,
            // then 100 because the range divides evenly.
            int count = (int)((track.Maximum - track.Minimum) / track.TickFrequency) + 1;
            if((track.Maximum - track.Minimum) % track.TickFrequency == 0) {
                count -= 1;
            }

            // With width 500 and 100 steps, one tick is 5 px; start 10 and duration 20 put the
            // edges at x 50 and x 150, so a press at x 52 or x 149 is within 3 px of an edge.
            double threshold = Math.Min(
                  Math.Abs(
                      (trackGrid.ActualWidth / count) * (track.Ticks.Last() - track.Minimum) - offset.X),
                  Math.Abs(
                      (trackGrid.ActualWidth / count) * (track.Ticks.Last() - track.Minimum + track.Duration) - offset.X)
                  );
            if(threshold < 3) {
                trackExtend = track;
                // A press more than 3 px from the start edge must be the one near the end edge.
                if(Math.Abs((trackGrid.ActualWidth / count) * (track.Ticks.Last() - track.Minimum) - offset.X) > 3) {
                    extendEnd = true;
                } else {
                    extendEnd = false;
                }
            } else {
                trackMove = track;
            }
            // Captures the mouse so move and up events keep arriving when the pointer leaves the
            // row.
            trackGrid.CaptureMouse();
        }


        /// <summary>
        /// Accepts the trimmed length by zeroing the trim counters on the track and on the
        /// KeyframeEditor. Revert then has nothing left to undo.
        /// </summary>
        private void click_ConfirmTrimm(object sender, RoutedEventArgs e) {
            TrackBar track = getContextParent(sender) as TrackBar;
            track.TrimmEnd = 0;
            track.TrimmStart = 0;
            KeyframeEditor editor = animator.KeyframeEditor.Children[0] as KeyframeEditor;
            editor.TrimmEnd = 0;
            editor.TrimmStart = 0;
            RefreshKeyframeEditor(); 
            click_TrackBar(track.Parent as Grid, new MouseEventArgs(Mouse.PrimaryDevice, DateTime.Now.Year));
        }

        /// <summary>
        /// Undoes trimming: start 10 and duration 20, extended left by 3 with Shift, becomes start
        /// 7, duration 23 and TrimmStart 3. Reverting restores start 10 and duration 20.
        /// </summary>
        private void click_RevertTrimm(object sender, RoutedEventArgs e) {
            TrackBar track = getContextParent(sender) as TrackBar;
            // move_extend_TrackBar only changes one trim counter while the other is zero. When
            // both are zero, the first branch subtracts nothing.
            if(track.TrimmStart == 0) {
                track.Duration = track.Duration - track.TrimmEnd;
                track.TrimmEnd = 0;
                (animator.KeyframeEditor.Children[0] as KeyframeEditor).TrimmEnd = 0;
            } else if(track.TrimmEnd == 0) {
                track.Duration = track.Duration - track.TrimmStart;
                track.Ticks.Add(track.Ticks.Last() + track.TrimmStart);
                track.TrimmStart = 0;
                (animator.KeyframeEditor.Children[0] as KeyframeEditor).TrimmStart = 0;
            }
            RefreshKeyframeEditor();
            click_TrackBar(track.Parent as Grid, new MouseEventArgs(Mouse.PrimaryDevice, DateTime.Now.Year));
        }

        /// <summary>
        /// Sends the animator zoom handler one wheel notch up and then one notch down.
        /// </summary>
        private void RefreshKeyframeEditor() {
            //reset keyframe editor, otherwise it will update the keyframes by lookin at the timebar not the trackbar
            animator.zoom_Timeline(animator.AnimatorBar, new MouseWheelEventArgs(Mouse.PrimaryDevice, DateTime.Now.Year, Mouse.MouseWheelDeltaForOneLine));
            animator.zoom_Timeline(animator.AnimatorBar, new MouseWheelEventArgs(Mouse.PrimaryDevice, DateTime.Now.Year, -Mouse.MouseWheelDeltaForOneLine));
        }
        /// <summary>
        /// Handles drag steps for whichever mode down_TrackBar chose. Each step changes the track
        /// by one tick once the pointer has moved a full tick width from offset.
        /// </summary>
        private void move_extend_TrackBar(object sender, MouseEventArgs e) {
            var trackGrid = sender as Grid;
            if(trackExtend != null) { //extend the track
                // Once a track has trimming, dragging without Shift, or dragging the edge opposite
                // the trimmed one, only shows the forbidden cursor.
                if(Keyboard.IsKeyUp(Key.LeftShift) && Keyboard.IsKeyUp(Key.RightShift) && (trackExtend.TrimmStart != 0 || trackExtend.TrimmEnd != 0)) {
                    Mouse.OverrideCursor = Cursors.No;
                } else if(extendEnd == true && trackExtend.TrimmStart != 0) {
                    Mouse.OverrideCursor = Cursors.No;
                } else if(extendEnd == false && trackExtend.TrimmEnd != 0) {
                    Mouse.OverrideCursor = Cursors.No;
                } else {
                    Mouse.OverrideCursor = Cursors.SizeWE;

                    double dist = trackExtend.Maximum - trackExtend.Minimum;
                    int count = (int)(dist / trackExtend.TickFrequency) + 1;
                    if(dist % trackExtend.TickFrequency == 0) {
                        count -= 1;
                    }
                    Point now = e.GetPosition(sender as IInputElement);
                    double delta = now.X - offset.X;

                    // Dragging the end edge moves the end while the start stays put; holding Shift
                    // counts the change as end trimming on the track and on the KeyframeEditor.
                    if(extendEnd == true) {
                        if(delta > (trackGrid.ActualWidth / count)) {
                            // The end may not pass the range Maximum.
                            if(trackExtend.Maximum > (trackExtend.Ticks.Last() + trackExtend.Duration)) {
                                // Appends the unchanged start, so Ticks.Last() stays the same
                                // while Duration changes.
                                trackExtend.Ticks.Add(trackExtend.Ticks.Last());
                                trackExtend.Duration += 1;
                                offset = now;
                                if(Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift)) {
                                    trackExtend.TrimmEnd++;
                                    (animator.KeyframeEditor.Children[0] as KeyframeEditor).TrimmEnd++;
                                }
                            }
                        } else if(delta < -(trackGrid.ActualWidth / count)) {
                            // Shrinking stops at a duration of 3 ticks.
                            if(trackExtend.Duration > 3) {
                                trackExtend.Ticks.Add(trackExtend.Ticks.Last());
                                trackExtend.Duration -= 1;
                                offset = now;
                                if(Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift)) {
                                    trackExtend.TrimmEnd--;
                                    (animator.KeyframeEditor.Children[0] as KeyframeEditor).TrimmEnd--;
                                }
                            }
                        }
                    } else {
                        // Dragging the start edge right moves the start up one tick and shortens
                        // the duration by one, so the end stays at the same tick.
                        if(delta > (trackGrid.ActualWidth / count)) {
                            if(trackExtend.Duration > 3) {
                                trackExtend.Ticks.Add(trackExtend.Ticks.Last() + 1);
                                trackExtend.Duration -= 1;
                                offset = now;
                                if(Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift)) {
                                    trackExtend.TrimmStart--;
                                    (animator.KeyframeEditor.Children[0] as KeyframeEditor).TrimmStart--;
                                }
                            }
                        } else if(delta < -(trackGrid.ActualWidth / count)) {
                            // Growing to the left stops at the range Minimum.
                            if(trackExtend.Ticks.Last() > trackExtend.Minimum) {
                                trackExtend.Ticks.Add(trackExtend.Ticks.Last() - 1);
                                trackExtend.Duration += 1;
                                offset = now;
                                if(Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift)) {
                                    trackExtend.TrimmStart++;
                                    (animator.KeyframeEditor.Children[0] as KeyframeEditor).TrimmStart++;
                                }
                            }
                        }
                    }

                    // Items 8 and 9 are the confirm and revert trimming entries; they are enabled
                    // only while a trim counter is nonzero.
                    if(trackExtend.TrimmStart != 0 || trackExtend.TrimmEnd != 0) {
                        (trackExtend.ContextMenu.Items[8] as MenuItem).IsEnabled = true;
                        (trackExtend.ContextMenu.Items[9] as MenuItem).IsEnabled = true;
                    } else {
                        (trackExtend.ContextMenu.Items[8] as MenuItem).IsEnabled = false;
                        (trackExtend.ContextMenu.Items[9] as MenuItem).IsEnabled = false;
                    }

                    //update animator startfield entry
                    animator.startfield.Text = trackExtend.Ticks.Last().ToString();
                    animator.durationfield.Text = trackExtend.Duration.ToString();
                }
            } else if(trackMove != null) { //move the track
                // Shifts the whole track one tick at a time, keeping its start at or above Minimum
                // and its end below Maximum; the duration is unchanged.
                Mouse.OverrideCursor = Cursors.Hand;
                int count = (int)((trackMove.Maximum - trackMove.Minimum) / trackMove.TickFrequency) + 1;
                if((trackMove.Maximum - trackMove.Minimum) % trackMove.TickFrequency == 0) {
                    count -= 1;
                }
                Point now = e.GetPosition(sender as IInputElement);
                double delta = now.X - offset.X;
                if(delta > (trackGrid.ActualWidth / count) && trackMove.Maximum > (trackMove.Ticks.Last() + trackMove.Duration)) {
                    trackMove.Ticks.Add(trackMove.Ticks.Last() + 1);
                    offset = now;
                } else if(delta < -(trackGrid.ActualWidth / count) && trackMove.Ticks.Last() > trackMove.Minimum) {
                    trackMove.Ticks.Add(trackMove.Ticks.Last() - 1);
                    offset = now;
                }

                animator.startfield.Text = trackMove.Ticks.Last().ToString();
                animator.durationfield.Text = trackMove.Duration.ToString();
            }
        }

        /// <summary>
        /// With Alt held, the mouse wheel moves the time cursor, clamped to the visible range.
        /// </summary>
        private void move_TimeCursor(object sender, MouseWheelEventArgs e) {
            if(Keyboard.IsKeyDown(Key.LeftAlt) || Keyboard.IsKeyDown(Key.RightAlt)) {
                // Integer division: a wheel delta of 120 moves one tick, while a delta of 60 gives
                // 0 and does not move the cursor.
                double value = TimeCursor.Ticks.Last() + e.Delta / Mouse.MouseWheelDeltaForOneLine;
                if(value < TimeCursor.Minimum) {
                    TimeCursor.Ticks.Add(TimeCursor.Minimum);
                } else if(value > TimeCursor.Maximum) {
                    TimeCursor.Ticks.Add(TimeCursor.Maximum);
                } else {
                    TimeCursor.Ticks.Add(value);
                }
                if(animator != null) {//if there is an animator
                    SetAnimatorCursor();
                }
            }
        }
        /// <summary>
        /// The animator cursor takes the timeline tick, as both count the same time. Outside the
        /// animator's range it is parked one step past the nearer end and keying is disabled.
        /// </summary>
        private void SetAnimatorCursor() {
            //set animators cursor position and clamp it
            if(TimeCursor.Ticks.Last() < animator.AnimatorBarTickBar.Minimum) {
                animator.TimeCursor.Ticks.Add(-1);
                animator.setkey.IsEnabled = false;
                animator.autokeying.IsEnabled = false;
                animator.autokeying.IsChecked = false;
            } else if(TimeCursor.Ticks.Last() > animator.AnimatorBarTickBar.Maximum) {
                animator.TimeCursor.Ticks.Add(animator.AnimatorBarTickBar.Maximum + 1);
                animator.setkey.IsEnabled = false;
                animator.autokeying.IsEnabled = false;
                animator.autokeying.IsChecked = false;
            } else {
                animator.TimeCursor.Ticks.Add(TimeCursor.Ticks.Last());
                // Inside the range, autokeying is re-enabled, and it is also checked when setkey
                // is currently disabled.
                if(animator.setkey.IsEnabled == false) {
                    animator.autokeying.IsChecked = true;
                }
                animator.autokeying.IsEnabled = true;
            }
            animator.currentfield.Text = TimeCursor.Ticks.Last().ToString();
        }

        /// <summary>
        /// Ends panning or cursor dragging on the timeline bar and releases the mouse.
        /// </summary>
        private void up_TimelineOrTimecursor(object sender, MouseEventArgs e) {
            drag = null;
            cursor = null;
            TimeLineBar.ReleaseMouseCapture();
        }

        /// <summary>
        /// A press within 3 px of the time cursor drags the cursor; any other press pans the
        /// visible range.
        /// </summary>
        private void down_TimelineOrTimecursor(object sender, MouseEventArgs e) {
            var grid = sender as Grid;
            TimelineBar bar = grid.Children[0] as TimelineBar;
            TimeCursor timeCursor = grid.Children[1] as TimeCursor;
            offset = e.GetPosition(TimeLineBar);
            int count = (int)((timeCursor.Maximum - timeCursor.Minimum) / timeCursor.TickFrequency) + 1;
            if((timeCursor.Maximum - timeCursor.Minimum) % timeCursor.TickFrequency == 0) {
                count -= 1;
            }
            // Example: width 500 over 100 steps with the cursor on tick 40 puts it at x 200, so
            // presses from x 198 to 202 grab it.
            double cursorDistance = ((grid.ActualWidth / count) * (timeCursor.Ticks.Last() - timeCursor.Minimum)) - offset.X;
            if(cursorDistance < 3 && cursorDistance > -3) {
                cursor = timeCursor;
            } else {
                drag = bar;
            }
            TimeLineBar.CaptureMouse();
        }

        private void move_TimelineOrTimecursor(object sender, MouseEventArgs e) {
            var grid = sender as Grid;
            // Panning: dragging right shows earlier ticks and dragging left shows later ticks, and
            // the range width stays the same.
            if(drag != null) { //update timeline
                double dist = (drag.Maximum - drag.Minimum);
                Point now = e.GetPosition(sender as IInputElement);
                if(now.X > offset.X && drag.Minimum > 0) {
                    double deltaX = now.X - offset.X;
                    // Converts pixels to ticks: a range of 50 over 500 px dragged 23 px gives 2.3,
                    // rounded to 2 ticks.
                    double deltaTick = Math.Round((dist / grid.ActualWidth) * deltaX);
                    drag.Minimum -= deltaTick;
                    drag.Maximum -= deltaTick;
                    // Clamping at 0 moves Maximum by the same amount, so the range width is kept.
                    if(drag.Minimum < 0) {
                        drag.Maximum -= drag.Minimum;
                        drag.Minimum = 0;
                    }
                } else if(now.X < offset.X && drag.Maximum < 100) {
                    double deltaX = offset.X - now.X;
                    double deltaTick = Math.Round((dist / grid.ActualWidth) * deltaX);
                    drag.Minimum += deltaTick;
                    drag.Maximum += deltaTick;
                    if(drag.Maximum > 100) {
                        drag.Minimum -= drag.Maximum - 100;
                        drag.Maximum = 100;
                    }
                }
                // Copies the new range to the tick scale, the cursor and every track bar so they
                // all stay aligned.
                TrackEditor tickbar = TrackEditor.Children[0] as TrackEditor;
                tickbar.Minimum = drag.Minimum;
                tickbar.Maximum = drag.Maximum;

                TimeCursor cursor = TimeLineBar.Children[1] as TimeCursor;
                cursor.Minimum = drag.Minimum;
                cursor.Maximum = drag.Maximum;

                for(int i = 1; i < TrackEditor.Children.Count; i++) {
                    Grid editPanel = TrackEditor.Children[i] as Grid;
                    TrackBar editBarTrack = editPanel.Children[0] as TrackBar;
                    editBarTrack.Minimum = drag.Minimum;
                    editBarTrack.Maximum = drag.Maximum;
                }

                offset = now;
            } else if(cursor != null) { //update timecursor
                // Dragging the cursor moves it one tick per tick width of travel, kept within
                // Minimum and Maximum.
                int count = (int)((cursor.Maximum - cursor.Minimum) / cursor.TickFrequency) + 1;
                if((cursor.Maximum - cursor.Minimum) % cursor.TickFrequency == 0) {
                    count -= 1;
                }
                Point now = e.GetPosition(sender as IInputElement);
                double delta = now.X - offset.X;
                if(delta > (grid.ActualWidth / count) && cursor.Ticks.Last() < cursor.Maximum) {
                    cursor.Ticks.Add(cursor.Ticks.Last() + 1);
                    offset = now;
                } else if(delta < -(grid.ActualWidth / count) && cursor.Ticks.Last() > cursor.Minimum) {
                    cursor.Ticks.Add(cursor.Ticks.Last() - 1);
                    offset = now;
                }
                if(animator != null) {//if there is an animator
                    SetAnimatorCursor();
                }
            }
        }

        /// <summary>
        /// Without Alt, the mouse wheel zooms the visible range, keeping its width between 25 and
        /// 100 ticks.
        /// </summary>
        private void zoom_Timeline(object sender, MouseWheelEventArgs e) {
            if(!Keyboard.IsKeyDown(Key.LeftAlt) && !Keyboard.IsKeyDown(Key.RightAlt)) {
                Point now = e.GetPosition(TimeLineBar);
                var grid = sender as Grid;
                TimelineBar bar = grid.Children[0] as TimelineBar;
                double dist = bar.Maximum - bar.Minimum;
                // Zooming in (positive delta) needs a width above 25, and zooming out needs a
                // width below 100.
                if((dist < 100 && e.Delta < 0) || (dist > 25 && e.Delta > 0)) {
                    // Where the pointer sits decides which end moves. Left of x 180, only Maximum
                    // changes; right of x 360, only Minimum changes; in between, both change. A
                    // delta of 120 moves one end by 10 ticks, or each end by 5.
                    if(now.X < 180) {
                        bar.Maximum -= e.Delta / 12;
                    } else if(now.X > 360) {
                        bar.Minimum += e.Delta / 12;
                    } else {
                        bar.Maximum -= e.Delta / 24;
                        bar.Minimum += e.Delta / 24;
                    }
                }
                // Clamping keeps the range within ticks 0 to 100.
                if(bar.Maximum > 100) {
                    bar.Maximum = 100;
                }
                if(bar.Minimum < 0) {
                    bar.Minimum = 0;
                }
                // Copies the new range to the tick scale, the cursor and every track bar, as
                // panning does.
                TrackEditor ticks = TrackEditor.Children[0] as TrackEditor;
                ticks.Minimum = bar.Minimum;
                ticks.Maximum = bar.Maximum;

                TimeCursor cursor = TimeLineBar.Children[1] as TimeCursor;
                cursor.Minimum = bar.Minimum;
                cursor.Maximum = bar.Maximum;

                for(int i = 1; i < TrackEditor.Children.Count; i++) {
                    Grid editPanel = TrackEditor.Children[i] as Grid;
                    TrackBar editBarTrack = editPanel.Children[0] as TrackBar;
                    editBarTrack.Minimum = bar.Minimum;
                    editBarTrack.Maximum = bar.Maximum;
                }
            }
        }
    }
}
