/*
 * Implements a WPF panel that shows the selected object's title and nine transform text fields,
 * with translation, rotation and scale each split into X, Y and Z. The translation and rotation
 * groups each have a pair of toggle buttons that switch between the object's own axes and another
 * object's axes. Choosing other axes locks the main window's panels and dims the scene until an
 * object is picked. The main window is reached by walking up exactly three Grid parents. The click
 * handlers use the tip window cached by EnablePropertyEditorForObject, so that method must run at
 * least once before either toggle is clicked.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Prototype.Components.PropertyEditor
{
    /// <summary>
    /// Interaktionslogik für PropertyEditor.xaml.
    /// </summary>
    public partial class PropertyEditor : UserControl
    {
        /// <summary>
        /// Stays null until the first call to EnablePropertyEditorForObject fills it with the main
        /// window's tipwindow; after that it is reused.
        /// </summary>
        private Prototype.Components.TipWindow.TipWindow tipWindow = null;

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyEditor"/> class.
        /// </summary>
        public PropertyEditor()
        {
            // Builds the XAML content, which creates the named elements such as objecttitle,
            // translationx and the toggle buttons used below.
            InitializeComponent();
        }

        /// <summary>
        /// Enables the property editor.
        /// </summary>
        /// <param name="objectTitle">Title of object the properties are of.</param>
        public void EnablePropertyEditorForObject(string objectTitle)
        {
            // Enabling the UserControl lets its child fields and toggles take input again after
            // DisablePropertyEditor.
            this.IsEnabled = true;
            this.objecttitle.Text = objectTitle;

            // The lookup runs only once. It walks Grid, Grid, Grid, MainWindow up the Parent
            // chain. If the control sits anywhere else, an `as` cast yields null and the next
            // `.Parent` access throws NullReferenceException.
            if (this.tipWindow == null)
            {
                this.tipWindow = ((((this.Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).tipwindow;
            }
        }

        /// <summary>
        /// Disables the property editor.
        /// </summary>
        public void DisablePropertyEditor()
        {
            // Only the enabled state and the title change here; the nine field values remain until
            // ClearProperties or UpdateProperties overwrites them.
            this.IsEnabled = false;
            this.objecttitle.Text = string.Empty;
        }

        /// <summary>
        /// Updates the properties.
        /// </summary>
        public void UpdateProperties()
        {
            // The main window's transformation string picks which field to update; it is read
            // fresh on every call, so no state is kept here.
            string transformation = ((((this.Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).transformation;
            if (transformation != null)
            {
                // Only the X field of the matching group gets a fixed value, and all other fields
                // keep their text. For example, "Rotation" sets rotationx to "43.2" and leaves
                // rotationy and rotationz unchanged. A string matching no case changes nothing.
                switch (transformation)
                {
                    case "Translation":
                        this.translationx.Text = "4.3";
                        break;
                    case "Rotation":
                        this.rotationx.Text = "43.2";
                        break;
                    case "Scale":
                        this.scalex.Text = "1.4";
                        break;
                }
            }
            else
            {
                // With no transformation, all fields are reset to identity values: zero
                // translation, zero rotation and a scale of one on each axis.
                this.translationx.Text = "0";
                this.translationy.Text = "0";
                this.translationz.Text = "0";
                this.rotationx.Text = "0";
                this.rotationy.Text = "0";
                this.rotationz.Text = "0";
                this.scalex.Text = "1";
                this.scaley.Text = "1";
                this.scalez.Text = "1";
            }
        }

        /// <summary>
        /// Clears all properties.
        /// </summary>
        public void ClearProperties()
        {
            // The chained assignment evaluates right to left, so every one of the nine fields
            // receives string.Empty.
            this.translationx.Text = this.translationy.Text = this.translationz.Text = this.rotationx.Text = this.rotationy.Text = this.rotationz.Text = this.scalex.Text = this.scaley.Text = this.scalez.Text = string.Empty;
        }

        /// <summary>
        /// Clicked the translation axes.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="e">The event.</param>
        private void click_translationAxes(object sender, RoutedEventArgs e)
        {
            // One handler serves both translation toggles and tells them apart by Name. A sender
            // that is not a ToggleButton would throw InvalidCastException here.
            ToggleButton tb = (ToggleButton)sender;

            //Get main window
            MainWindow mw = (((((this.Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow));

            //Actions if not selected yet
            if (tb.IsChecked.Value)
            {
                //Manage buttons
                switch (tb.Name)
                {
                    // Local axes chosen: hide both other-object prompts, uncheck the partner
                    // toggle, clear the tip, and restore the main window and the translation
                    // fields to normal use.
                    case "localTranslation":
                        //Manage buttons
                        this.otherTranslationDoSelection.Visibility = Visibility.Collapsed;
                        this.otherTranslationSelection.Visibility = Visibility.Collapsed;
                        this.otherTranslation.IsChecked = false;

                        //Manage TipWindow
                        this.tipWindow.SetTipWindowContent(string.Empty, string.Empty, string.Empty);

                        //Manage MainWindow buttons
                        mw.animationexplorer.IsEnabled =
                            mw.timelineXaml.IsEnabled =
                            mw.animatorXaml.IsEnabled =
                            mw.toolbar.IsEnabled = true;
                        // Full opacity, together with the re-enabled panels, marks that the scene
                        // is no longer waiting for an axis-source pick.
                        mw.scene.Opacity = 1;
                        this.translationx.IsEnabled =
                            this.translationy.IsEnabled =
                            this.translationz.IsEnabled = true;
                        break;
                    // Other axes chosen: show the selection prompt, uncheck the local toggle, and
                    // show a tip asking the user to pick an object. The main window's panels are
                    // locked and the translation fields disabled until a pick is made.
                    // otherTranslationSelection is left in whatever state it already had.
                    case "otherTranslation":
                        //Manage buttons
                        this.otherTranslationDoSelection.Visibility = Visibility.Visible;
                        this.localTranslation.IsChecked = false;

                        //Manage TipWindow
                        this.tipWindow.SetTipWindowContent("Transform along another object's axes", "Select desired object from SceneExplorer or directly in the 3D scene to use its axes for the transformation.", string.Empty);

                        //Manage MainWindow buttons
                        mw.animationexplorer.IsEnabled =
                            mw.timelineXaml.IsEnabled =
                            mw.animatorXaml.IsEnabled =
                            mw.toolbar.IsEnabled = false;
                        // Half opacity signals that the scene is waiting for the user to pick the
                        // object whose axes will be used.
                        mw.scene.Opacity = 0.5;
                        this.translationx.IsEnabled =
                            this.translationy.IsEnabled =
                            this.translationz.IsEnabled = false;
                        break;
                }
            }
            //Actions if not unselected yet
            else
            {
                //Manage buttons
                tb.IsChecked = false;

                //Manage buttons
                switch (tb.Name)
                {
                    // Unchecking local switches to other-object axes. The UI ends in the same
                    // state as the "otherTranslation" checked case: prompt shown, tip set, panels
                    // locked, scene at 0.5 and fields disabled.
                    case "localTranslation":
                        //Manage buttons
                        this.otherTranslationDoSelection.Visibility = Visibility.Visible;
                        this.otherTranslation.IsChecked = true;

                        //Manage TipWindow
                        this.tipWindow.SetTipWindowContent("Transform along another object's axes", "Select desired object from SceneExplorer or directly in the 3D scene to use its axes for the transformation.", string.Empty);

                        //Manage MainWindow buttons
                        mw.animationexplorer.IsEnabled =
                            mw.timelineXaml.IsEnabled =
                            mw.animatorXaml.IsEnabled =
                            mw.toolbar.IsEnabled = false;
                        mw.scene.Opacity = 0.5;
                        this.translationx.IsEnabled =
                            this.translationy.IsEnabled =
                            this.translationz.IsEnabled = false;
                        break;
                    // Unchecking other axes falls back to local axes. The UI ends in the same
                    // state as the "localTranslation" checked case: prompts hidden, tip cleared,
                    // panels unlocked, scene at 1 and fields enabled.
                    case "otherTranslation":
                        //Manage buttons
                        this.otherTranslationDoSelection.Visibility = Visibility.Collapsed;
                        this.otherTranslationSelection.Visibility = Visibility.Collapsed;
                        this.localTranslation.IsChecked = true;

                        //Manage TipWindow
                        this.tipWindow.SetTipWindowContent(string.Empty, string.Empty, string.Empty);
                        mw.animationexplorer.IsEnabled =
                            mw.timelineXaml.IsEnabled =
                            mw.animatorXaml.IsEnabled =
                            mw.toolbar.IsEnabled = true;
                        mw.scene.Opacity = 1;
                        this.translationx.IsEnabled =
                            this.translationy.IsEnabled =
                            this.translationz.IsEnabled = true;
                        break;
                }
            }
        }

        /// <summary>
        /// Clicked the rotation axes.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="e">The event.</param>
        private void click_rotationAxes(object sender, RoutedEventArgs e)
        {
            // Applies the same two-mode toggle logic as click_translationAxes to the rotation
            // toggles, rotation prompts and rotation fields. The main window and tip window
            // changes are shared with translation, so the last handler to run decides their state.
            ToggleButton tb = (ToggleButton)sender;

            //Get main window
            MainWindow mw = (((((this.Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow));

            //Actions if not selected yet
            if (tb.IsChecked.Value)
            {
                //Manage buttons
                switch (tb.Name)
                {
                    // Local rotation axes chosen: hide both rotation prompts, uncheck the partner
                    // toggle, clear the tip, and unlock the main window and the rotation fields.
                    case "localRotation":
                        //Manage buttons
                        this.otherRotationDoSelection.Visibility = Visibility.Collapsed;
                        this.otherRotationSelection.Visibility = Visibility.Collapsed;
                        this.otherRotation.IsChecked = false;

                        //Manage TipWindow
                        this.tipWindow.SetTipWindowContent(string.Empty, string.Empty, string.Empty);

                        //Manage MainWindow buttons
                        mw.animationexplorer.IsEnabled =
                            mw.timelineXaml.IsEnabled =
                            mw.animatorXaml.IsEnabled =
                            mw.toolbar.IsEnabled = true;

                        mw.scene.Opacity = 1;
                        this.rotationx.IsEnabled =
                            this.rotationy.IsEnabled =
                            this.rotationz.IsEnabled = true;
                        break;
                    // Other rotation axes chosen: show the rotation selection prompt and the pick
                    // tip, lock the main window's panels, dim the scene, and disable the rotation
                    // fields. otherRotationSelection is left unchanged.
                    case "otherRotation":
                        //Manage buttons
                        this.otherRotationDoSelection.Visibility = Visibility.Visible;
                        this.localRotation.IsChecked = false;

                        //Manage TipWindow
                        this.tipWindow.SetTipWindowContent("Transform along another object's axes", "Select desired object from SceneExplorer or directly in the 3D scene to use its axes for the transformation.", string.Empty);

                        //Manage MainWindow buttons
                        mw.animationexplorer.IsEnabled =
                            mw.timelineXaml.IsEnabled =
                            mw.animatorXaml.IsEnabled =
                            mw.toolbar.IsEnabled = false;

                        mw.scene.Opacity = 0.5;
                        this.rotationx.IsEnabled =
                            this.rotationy.IsEnabled =
                            this.rotationz.IsEnabled = false;
                        break;
                }
            }
            //Actions if not unselected yet
            else
            {
                //Manage buttons
                tb.IsChecked = false;

                //Manage buttons
                switch (tb.Name)
                {
                    // Unchecking local rotation produces the same result as checking
                    // "otherRotation": the UI enters the state of waiting for a pick.
                    case "localRotation":
                        //Manage buttons
                        this.otherRotationDoSelection.Visibility = Visibility.Visible;
                        this.otherRotation.IsChecked = true;

                        //Manage TipWindow
                        this.tipWindow.SetTipWindowContent("Transform along another object's axes", "Select desired object from SceneExplorer or directly in the 3D scene to use its axes for the transformation.", string.Empty);

                        //Manage MainWindow buttons
                        mw.animationexplorer.IsEnabled =
                            mw.timelineXaml.IsEnabled =
                            mw.animatorXaml.IsEnabled =
                            mw.toolbar.IsEnabled = false;
                        mw.scene.Opacity = 0.5;
                        this.rotationx.IsEnabled =
                            this.rotationy.IsEnabled =
                            this.rotationz.IsEnabled = false;
                        break;
                    // Unchecking other rotation axes returns to local axes, with the same end
                    // state as checking "localRotation".
                    case "otherRotation":
                        //Manage buttons
                        this.otherRotationDoSelection.Visibility = Visibility.Collapsed;
                        this.otherRotationSelection.Visibility = Visibility.Collapsed;
                        this.localRotation.IsChecked = true;

                        //Manage TipWindow
                        this.tipWindow.SetTipWindowContent(string.Empty, string.Empty, string.Empty);

                        //Manage MainWindow buttons
                        mw.animationexplorer.IsEnabled =
                            mw.timelineXaml.IsEnabled =
                            mw.animatorXaml.IsEnabled =
                            mw.toolbar.IsEnabled = true;
                        mw.scene.Opacity = 1;
                        this.rotationx.IsEnabled =
                            this.rotationy.IsEnabled =
                            this.rotationz.IsEnabled = true;
                        break;
                }
            }
        }
    }
}
