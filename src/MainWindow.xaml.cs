/*
 * Coordinates the editor's panels around two picture panes. Clicks on the main picture are
 * hit-tested against fixed pixel rectangles to pick the cube, one of its axis handles, or the
 * sphere. Each outcome swaps bitmaps and updates the toolbar, explorers, timeline, animator and
 * property editor together. SelectObject and UnselectObject move all panels into the selected or
 * unselected state, and SetScene, which the toolbar also calls, is the single place that loads
 * pictures.
 */
using Prototype.Components.Animator;
using Prototype.Components.AnimationExplorer;
using Prototype.Components.PropertyEditor;
using Prototype.Components.SceneExplorer;
using Prototype.Components.ToolBar;
using Prototype.Components.Timeline;
using Prototype.Components.TipWindow;
using System;
using System.Globalization;
using System.IO.Pipes;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Prototype
{
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Set to "Translation", "Scale" or "Rotation" when an axis handle is used, always before
        /// UpdateProperties runs; null means no transform has been started since the last unselect.
        /// </summary>
        public String transformation = null;

        private SceneExplorer sceneExplorer;
        private Components.ToolBar.ToolBar toolBar;
        private AnimationExplorer animationExplorer;
        private PropertyEditor propertyEditor;
        private Timeline timeline;
        private Animator animator;

        public MainWindow()
        {
            InitializeComponent();

            // Invariant culture on the UI thread makes number formatting and parsing use a dot
            // decimal separator whatever the system locale.
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

            // Copies the XAML-named elements into typed fields that the rest of the class uses.
            sceneExplorer = sceneexplorer;
            toolBar = toolbar;
            animationExplorer = animationexplorer;
            propertyEditor = propertyeditor;
            timeline = timelineXaml;
            animator = animatorXaml;
        }

        public void SelectObject(String selectedObject)
        {
            switch (selectedObject)
            {
                case "Cube":
                    {
                        // Picking the cube while explorer_item2 is selected first runs
                        // UnselectObject, so every panel is reset before the cube's state is
                        // applied.
                        if (sceneExplorer.explorer_item2.IsSelected)
                            UnselectObject();

                        SetScene("Selected.png");

                        toolBar.EnableObjectTools();
                        animationExplorer.IsEnabled = true;
                        timeline.IsEnabled = true;
                        timeline.TrackEditor.Visibility = Visibility.Visible;
                        timeline.TrackPanel.Visibility = Visibility.Visible;
                        propertyEditor.EnablePropertyEditorForObject(selectedObject);
                        propertyEditor.UpdateProperties();

                        break;
                    }
                // In axis-selection or other-transform mode this shows only the axes picture in
                // the secondary pane and does not unselect, so the cube's panels stay active.
                case "Sphere":
                    {
                        // other transforms mode
                        if (animator.axisselection.Visibility.Equals(Visibility.Visible) ||
                            propertyEditor.otherTranslation.IsChecked.Value ||
                            propertyEditor.otherRotation.IsChecked.Value)
                            SetScene("S_Axes.png", true);
                        else
                        {
                            if (sceneExplorer.explorer_item.IsSelected)
                                UnselectObject();

                            SetScene("S_Selected.png", true);
                        }
                        break;
                    }
            }            
            // Runs for any name, including one with no case above.
            sceneExplorer.SelectItem(selectedObject);
        }

        public void UnselectObject()
        {
            SetScene("Unselected.png");

            transformation = null;

            sceneExplorer.UnselectItem();
            toolBar.DisableObjectTools();
            animationExplorer.IsEnabled = false;
            timeline.IsEnabled = false;
            // Restores each highlighted track's colour, coral when its Overlaping flag is set and
            // light blue otherwise, before the list is emptied.
            foreach (TrackBar track in timeline.selectedTracks)
            {
                if(track.Overlaping == false)
                    track.Fill = new SolidColorBrush(Colors.LightBlue);
                else
                    track.Fill = new SolidColorBrush(Colors.LightCoral);
            }
            timeline.selectedTracks.Clear();
            timeline.TrackEditor.Visibility = Visibility.Hidden;
            timeline.TrackPanel.Visibility = Visibility.Hidden;
            // Hides all four animator views so that none is left open once the animator is
            // disabled below.
            animator.presetview.Visibility = animator.keyframeview.Visibility = animator.fcurveview.Visibility = animator.axisselection.Visibility = Visibility.Hidden;
            animator.IsEnabled = false;
            propertyEditor.DisablePropertyEditor();
            propertyEditor.ClearProperties();
            SetScene("S_Unselected.png", true);
        }

        /// <summary>
        /// Resolves the name in the application's Images resource folder; SetScene("Scale.png")
        /// replaces the main pane, and passing secondary as true targets secondaryscene instead.
        /// </summary>
        public void SetScene(String scenePicture, bool secondary = false)
        {
            if (!secondary)
                scene.Source = new BitmapImage(new Uri("pack://application:,,,/Images/" + scenePicture));
            else
                secondaryscene.Source = new BitmapImage(new Uri("pack://application:,,,/Images/" + scenePicture));
        }

        public void ShowPopup(String title, String text)
        {
            Window popup = new Window
            {
                Title = title,
                Width = 350,
                Height = 250,
            };

            StackPanel panel = new StackPanel
            {
                Orientation = Orientation.Vertical,
                VerticalAlignment = VerticalAlignment.Center,
            };
            panel.Children.Add(new TextBlock()
            {
                Text = text,
                TextWrapping = TextWrapping.Wrap
            });
            // IsCancel lets the OK button or the Escape key close the modal window, and ShowDialog
            // blocks the caller until it closes.
            panel.Children.Add(new Button()
            {
                Content = "OK",
                IsCancel = true
            });

            popup.Content = panel;
            popup.ShowDialog();
        }

        private void click_Object(object sender, MouseEventArgs e)
        {
            // Coordinates are relative to the sender. The cube rectangle holds two handle
            // rectangles, checked in order: x handle, then z handle, then the cube body. A click
            // at (480, 240) hits the x handle, and one at (300, 100) hits only the cube.
            System.Windows.Point position = e.GetPosition(sender as IInputElement);

            // cube
            if (position.X > 246 && position.X < 572 && position.Y > 86 && position.Y < 406)
            {
                // other transforms mode
                if (!animator.axisselection.Visibility.Equals(Visibility.Visible) &&
                    !propertyEditor.otherTranslation.IsChecked.Value &&
                    !propertyEditor.otherRotation.IsChecked.Value)
                {
                    // own x-axis
                    if (position.X > 470 && position.X < 499 && position.Y > 234 && position.Y < 247)
                    {
                        // translate
                        if (toolBar.translate.IsChecked.Value)
                        {
                            // Translating on the x handle changes the picture and transformation
                            // before the property refresh, and adds a keyframe only while the
                            // animator is enabled and auto-keying is on.
                            SetScene("Translation_x.png");
                            transformation = "Translation";

                            propertyEditor.UpdateProperties();

                            if (animator.IsEnabled && animator.autokeying.IsChecked.Value)
                            {
                                animator.createKeyframePoint("Translate");
                            }
                        }
                        // scale
                        if (toolBar.scale.IsChecked.Value)
                        {
                            // Scaling records no keyframe, unlike translation and rotation.
                            transformation = "Scale";

                            SetScene("Scale_x.png");
                            propertyEditor.UpdateProperties();
                        }
                    }
                    // own z-axis
                    else if (position.X > 412 && position.X < 421 && position.Y > 185 && position.Y < 277)
                    {
                        // rotate
                        if (toolBar.rotate.IsChecked.Value)
                        {
                            // Rotation follows the same order as translation and is keyframed
                            // under "Rotate".
                            SetScene("Rotation_x.png");
                            transformation = "Rotation";

                            propertyEditor.UpdateProperties();

                            if (animator.IsEnabled && animator.autokeying.IsChecked.Value)
                            {
                                animator.createKeyframePoint("Rotate");
                            }
                        }
                    }
                    // object itself
                    else
                    {
                        // Reached for any cube click outside both handles. A handle click with
                        // only the select tool active does nothing, and in other-transform mode
                        // the whole cube rectangle is ignored.
                        SelectObject("Cube");
                    }
                }
            }
            else if (position.X > 1010 && position.X < 1132 && position.Y > 176 && position.Y < 304)
            {
                // SelectObject runs first; in the other-transform branches below, the secondary
                // pane it set to the axes picture is then set back to S_Unselected.
                SelectObject("Sphere");
                if (animator.axisselection.Visibility.Equals(Visibility.Visible))
                {
                    // In axis-selection mode a sphere click unlocks the axis choice stack and the
                    // confirm button, and shows the selected marker.
                    animator.axisselectionstack.IsEnabled = true;
                    animator.confirm.IsEnabled = true;
                    animator.selected.Visibility = Visibility.Visible;
                }
                else
                {
                    if (propertyEditor.otherTranslation.IsChecked.Value)
                    {
                        // In other-translation mode this swaps the prompt for the selection
                        // display, unlocks the three translation fields, enables the panels and
                        // sets the scene opacity to 1.
                        propertyEditor.otherTranslationDoSelection.Visibility = Visibility.Hidden;
                        propertyEditor.otherTranslationSelection.Visibility = Visibility.Visible;

                        propertyEditor.translationx.IsEnabled = propertyEditor.translationy.IsEnabled = propertyEditor.translationz.IsEnabled = true;

                        toolBar.IsEnabled = propertyEditor.IsEnabled = timelineXaml.IsEnabled = animationexplorer.IsEnabled = true;

                        scene.Opacity = 1;
                        SetScene("S_Unselected.png", true);
                    }
                    else if (propertyEditor.otherRotation.IsChecked.Value)
                    {
                        // Repeats those steps for other-rotation mode, using the rotation fields.
                        propertyEditor.otherRotationDoSelection.Visibility = Visibility.Hidden;
                        propertyEditor.otherRotationSelection.Visibility = Visibility.Visible;

                        propertyEditor.rotationx.IsEnabled = propertyEditor.rotationy.IsEnabled = propertyEditor.rotationz.IsEnabled = true;

                        toolBar.IsEnabled = propertyEditor.IsEnabled = timelineXaml.IsEnabled = animationexplorer.IsEnabled = true;

                        scene.Opacity = 1;
                        SetScene("S_Unselected.png", true);
                    }
                }
            }
            else
            {
                // A click outside both objects clears the selection and leaves every special mode:
                // opacity returns to 1, and the axis-selection controls and both other-transform
                // prompts are disabled or hidden.
                UnselectObject();

                scene.Opacity = 1;

                animator.axisselectionstack.IsEnabled = false;
                animator.confirm.IsEnabled = false;
                animator.selected.Visibility = Visibility.Hidden;

                propertyEditor.otherTranslationDoSelection.Visibility = Visibility.Hidden;
                propertyEditor.otherTranslationSelection.Visibility = Visibility.Hidden;

                propertyEditor.otherRotationDoSelection.Visibility = Visibility.Hidden;
                propertyEditor.otherRotationSelection.Visibility = Visibility.Hidden;
            }
        }
    }
}
