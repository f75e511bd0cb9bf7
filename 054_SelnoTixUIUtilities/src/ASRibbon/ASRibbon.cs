/*
 * Builds WPF Ribbon tabs from two dependency properties. DefaultPages is one page group shown as
 * ordinary tabs, and ContextGroups is a collection of page groups, each shown as a coloured
 * contextual tab group. When either property gets a new value, its change callback unbinds and
 * removes the tabs it built last time, then converts the new groups through ToPages. ToPages walks
 * pages, groups and items and hands each item to CreateItems, which picks a Create method by the
 * item's runtime type. Most control properties are bindings back to the model item, so later model
 * changes show up in the ribbon. The two private lists record which tabs came from which property,
 * so each callback touches only its own tabs in the shared Items collection.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Media;
using SelnoTix.UIInfrastructure.Ribbon;
using Microsoft.Windows.Controls.Ribbon;

namespace SelnoTix.UIUtilities.ASRibbon
{
    /// <summary>
    /// Ribbon whose tabs are generated from model objects. The callbacks run only when a property
    /// value itself is replaced, so adding to or removing from the same ContextGroups collection,
    /// or changing the pages inside the same DefaultPages object, rebuilds no tabs.
    /// </summary>
    public class ASRibbon : Microsoft.Windows.Controls.Ribbon.Ribbon
    {
        /// <summary>
        /// Tabs created from ContextGroups on the last rebuild, kept so the next ContextGroups
        /// change can remove exactly these from Items without touching the default tabs.
        /// </summary>
        private readonly List<RibbonTab> m_ContextualPages;
        /// <summary>
        /// Tabs created from DefaultPages on the last rebuild; DefaultPagesChanged uses this list
        /// in the same way.
        /// </summary>
        private readonly List<RibbonTab> m_DefaultPages;

        /// <summary>
        /// Defaults to null, meaning no default tabs until a group is assigned; each assignment of
        /// a different value runs DefaultPagesChanged.
        /// </summary>
        public static readonly DependencyProperty DefaultPagesProperty =
            DependencyProperty.Register(
                nameof(DefaultPages),
                typeof(ASRibbonPageGroup),
                typeof(ASRibbon),
                new FrameworkPropertyMetadata(null) {PropertyChangedCallback = DefaultPagesChanged});

        /// <summary>
        /// Holds the collection object itself. ContextPagesChanged runs when a different collection
        /// or null is assigned, not when the contents of the current collection change.
        /// </summary>
        public static readonly DependencyProperty ContextGroupsProperty =
            DependencyProperty.Register(
                nameof(ContextGroups),
                typeof(ObservableCollection<ASRibbonContextPageGroup>),
                typeof(ASRibbon),
                new FrameworkPropertyMetadata(null) { PropertyChangedCallback = ContextPagesChanged });

        /// <summary>
        /// Both lists start empty, so the first change callback has nothing to remove.
        /// </summary>
        public ASRibbon()
        {
            m_DefaultPages = new List<RibbonTab>();
            m_ContextualPages = new List<RibbonTab>();
        }

        public ObservableCollection<ASRibbonContextPageGroup> ContextGroups
        {
            get => (ObservableCollection<ASRibbonContextPageGroup>)GetValue(ContextGroupsProperty);
            set => SetValue(ContextGroupsProperty, value);
        }

        public ASRibbonPageGroup DefaultPages
        {
            get => (ASRibbonPageGroup)GetValue(DefaultPagesProperty);
            set => SetValue(DefaultPagesProperty, value);
        }

        /// <summary>
        /// Returns one RibbonTab per model page, in order. Each tab holds one RibbonGroup per model
        /// group, and each RibbonGroup holds the controls CreateItems built for that group's items.
        /// The tabs are only returned; the callers add them to Items and record them in their
        /// tracking list.
        /// </summary>
        private IEnumerable<RibbonTab> ToPages(ASRibbonPageGroup pagegroup)
        {
            List<RibbonTab> pages = new List<RibbonTab>();
            foreach (ARibbonPage r_page in pagegroup.Pages)
            {
                RibbonTab pg = new RibbonTab {Header = r_page.Text};
                // The tab's IsSelected is bound to the model page's IsSelected, so the page's
                // value drives which tab is selected.
                pg.SetBinding(RibbonTab.IsSelectedProperty, new Binding(nameof(r_page.IsSelected)) { Source = r_page });
                foreach (ARibbonGroup r_group in r_page.Groups)
                {
                    RibbonGroup g = new RibbonGroup();

                    g.Header = r_group.Text;
                    foreach (ARibbonBase r_item in r_group.Items)
                    {
                        // One model item can yield several controls (a radio collection yields one
                        // per radio) or none (an unrecognised type), so the results are added one
                        // by one.
                        IEnumerable<object> items = CreateItems(r_item);

                        foreach (object item in items)
                        {
                            g.Items.Add(item);
                        }
                    }

                    pg.Items.Add(g);
                }
                pages.Add(pg);
            }
            return pages;
        }

        /// <summary>
        /// Returns a list rather than one control because a radio collection expands into several
        /// buttons. isInsideMenu matters only for plain buttons: inside a split or menu button's
        /// dropdown they become RibbonMenuItems instead of RibbonButtons. An item of any type not
        /// tested here returns an empty list and is dropped without notice.
        /// </summary>
        static IEnumerable<object> CreateItems(ARibbonBase item, bool isInsideMenu = false)
        {
            List<object> items = new List<object>();
            // This test comes before the ASRibbonButton test. A big toggle item is also handled as
            // an ASRibbonButton (it is passed to AssignUniformTooltipBehavior), so moving the test
            // down could turn toggles into plain buttons.
            if (item is ARibbonBigToggleButtonItem)
            {
                RibbonToggleButton button = CreateBigToggleButton(item as ARibbonBigToggleButtonItem);
                items.Add(button);
            }
            else if (item is ASRibbonButton)
            {
                ASRibbonButton button = (ASRibbonButton)item;
                // Children take precedence over isInsideMenu, so a button with children nested
                // inside a menu still becomes a split button, which gives nested dropdowns.
                if (button.Children != null && button.Children.Count > 0)
                {
                    RibbonSplitButton splitButton = CreateSplitButton(button);
                    items.Add(splitButton);
                }
                else if (!isInsideMenu)
                {
                    RibbonButton ribbonButton = CreateButton(button);
                    items.Add(ribbonButton);
                }
                else
                {
                    RibbonMenuItem menuItem = CreateMenuItem(button);
                    items.Add(menuItem);
                }
            }
            else if (item is ASRibbonCheckBoxItem)
            {
                RibbonCheckBox checkbox = CreateRibbonCheckBox(item);
                items.Add(checkbox);
            }
            else if (item is ARibbonRadioButtonCollectionItem)
            {
                ARibbonRadioButtonCollectionItem collection = item as ARibbonRadioButtonCollectionItem;
                // A fresh group name for each collection makes the radios in one collection
                // exclusive with each other but independent of every other collection, including
                // one built from the same model on a later rebuild. Format N gives 32 hex digits
                // with no hyphens.
                string groupId = Guid.NewGuid().ToString("N", CultureInfo.InvariantCulture);
                var radios = collection.RadioButtonsCollection;
                foreach (ARibbonRadioButtonItem radio in radios)
                {
                    // Big radio items get a large image and command bindings; all other radios get
                    // the small-image version with alignment bindings.
                    if (!(radio is ARibbonBigRadioButtonItem bigrb))
                    {
                        RibbonRadioButton rb = CreateRadioButton(radio, groupId);
                        items.Add(rb);
                    }
                    else
                    {
                        RibbonRadioButton rb = CreateBigRadioButton(bigrb, groupId);
                        items.Add(rb);
                    }
                }
            }
            else if (item is ASRibbonComboBox)
            {
                RibbonComboBox rdropdown = CreateRibbonCombobox(item as ASRibbonComboBox);
                items.Add(rdropdown);
            }
            else if (item is ASRibbonTextBox)
            {
                RibbonTextBox rtextbox = CreateRibbonTextBox(item as ASRibbonTextBox);
                items.Add(rtextbox);
            }
            else if (item is ASRibbonPromptTextBox)
            {
                // Passing false means the heading always gets the 10-unit top margin from
                // CreateCustomTextBox.
                items.Add(CreateCustomTextBox(item as ASRibbonPromptTextBox, false));
            }
            else if (item is ASRibbonContentPresenter)
            {
                items.Add(CreateRibbonContentPresenter(item as ASRibbonContentPresenter));
            }
            else if (item is ASRibbonMenuButton)
            {
                items.Add(CreateMenuButton(item as ASRibbonMenuButton));
            }
            return items;
        }

        private static RibbonContentPresenter CreateRibbonContentPresenter(ASRibbonContentPresenter item)
        {
            return new RibbonContentPresenter
            {
                Content = item.Content
            };
        }

        /// <summary>
        /// Label, command, parameter and image are bound to the model button, so later changes on
        /// it update the control. For Command and CommandParameter, a Binding supplied by the model
        /// takes the place of the default binding to the button's own property of that name.
        /// </summary>
        private static RibbonButton CreateButton(ASRibbonButton button)
        {
            RibbonButton rb = new RibbonButton();
            AssignUniformTooltipBehavior(rb, button);
            rb.SetBinding(RibbonButton.LabelProperty,
                new Binding(nameof(ASRibbonButton.Text)) { Source = button });

            if (button.CommandBinding != null)
            {
                rb.SetBinding(ButtonBase.CommandProperty,
                    button.CommandBinding);
            }
            else
            {
                rb.SetBinding(ButtonBase.CommandProperty,
                    new Binding(nameof(ASRibbonButton.Command)) { Source = button });
            }
            if (button.CommandParameterBinding != null)
            {
                rb.SetBinding(ButtonBase.CommandParameterProperty,
                    button.CommandParameterBinding);
            }
            else
            {
                rb.SetBinding(ButtonBase.CommandParameterProperty,
                    new Binding(nameof(ASRibbonButton.CommandParameter)) { Source = button });
            }
            // Only big buttons take an IsEnabledBinding here; other buttons get their enabled
            // state from their bound command as usual for WPF command sources.
            if (button is ARibbonBigButtonItem)
            {
                ARibbonBigButtonItem bigButton = (ARibbonBigButtonItem)button;
                rb.SetBinding(RibbonButton.LargeImageSourceProperty,
                    new Binding(nameof(ARibbonBigButtonItem.LargeImage)) { Source = button });
                if (bigButton.IsEnabledBinding != null)
                {
                    rb.SetBinding(IsEnabledProperty, bigButton.IsEnabledBinding);
                }
            }
            else if (button is ARibbonSmallButtonItem)
            {
                rb.SetBinding(RibbonButton.LargeImageSourceProperty,
                    new Binding(nameof(ARibbonBigButtonItem.SmallImage)) { Source = button });
            }
            return rb;
        }

        /// <summary>
        /// Builds the form a plain button takes inside a split or menu button dropdown. Header,
        /// command, parameter and image are bound to the button's own properties by name.
        /// </summary>
        private static RibbonMenuItem CreateMenuItem(ASRibbonButton button)
        {
            RibbonMenuItem rb = new RibbonMenuItem();
            AssignUniformTooltipBehavior(rb, button);
            rb.SetBinding(HeaderedItemsControl.HeaderProperty,
                new Binding(nameof(ASRibbonButton.Text)) { Source = button });
            rb.SetBinding(System.Windows.Controls.MenuItem.CommandProperty,
                new Binding(nameof(ASRibbonButton.Command)) { Source = button });
            rb.SetBinding(System.Windows.Controls.MenuItem.CommandParameterProperty,
                new Binding(nameof(ASRibbonButton.CommandParameter)) { Source = button });
            if (button is ARibbonBigButtonItem)
            {
                rb.SetBinding(RibbonMenuItem.ImageSourceProperty,
                    new Binding(nameof(ARibbonBigButtonItem.LargeImage)) { Source = button });
            }
            else if (button is ARibbonSmallButtonItem)
            {
                rb.SetBinding(RibbonMenuItem.ImageSourceProperty,
                    new Binding(nameof(ARibbonBigButtonItem.SmallImage)) { Source = button });
            }

            return rb;
        }

        /// <summary>
        /// Applied to controls built from button-type items; radio buttons, check boxes, combo
        /// boxes and text boxes don't get it.
        /// </summary>
        private static void AssignUniformTooltipBehavior(DependencyObject target, ASRibbonButton source)
        {
            // Lets a disabled control, for example one whose command can't execute, still show its
            // tooltip.
            ToolTipService.SetShowOnDisabled(target, true);
            ToolTipService.SetShowDuration(target, 60000); // 1 minute
            // The tooltip is set once rather than bound, so if ToolTip is later changed on the
            // model, the control keeps the original value.
            ToolTipService.SetToolTip(target, source.ToolTip);
        }

        /// <summary>
        /// The top part runs the button's own command, and the dropdown holds the controls built
        /// from its children.
        /// </summary>
        private static RibbonSplitButton CreateSplitButton(ASRibbonButton button)
        {
            RibbonSplitButton rb = new RibbonSplitButton();
            AssignUniformTooltipBehavior(rb, button);
            rb.SetBinding(RibbonMenuButton.LabelProperty,
                new Binding(nameof(ASRibbonButton.Text)) { Source = button });
            rb.SetBinding(RibbonSplitButton.CommandProperty,
                new Binding(nameof(ASRibbonButton.Command)) { Source = button });
            rb.SetBinding(RibbonSplitButton.CommandParameterProperty,
                new Binding(nameof(ASRibbonButton.CommandParameter)) { Source = button });
            if (button is ARibbonBigButtonItem)
            {
                rb.SetBinding(RibbonMenuButton.LargeImageSourceProperty,
                    new Binding(nameof(ARibbonBigButtonItem.LargeImage)) { Source = button });
            }
            else if (button is ARibbonSmallButtonItem)
            {
                rb.SetBinding(RibbonMenuButton.LargeImageSourceProperty,
                    new Binding(nameof(ARibbonBigButtonItem.SmallImage)) { Source = button });
            }
            // Always true when reached from CreateItems, which makes split buttons only for
            // buttons that have children.
            if (button.Children != null && button.Children.Count > 0)
            {
                List<object> children = new List<object>();
                foreach (var child in button.Children)
                {
                    // Plain child buttons become menu items, and children with their own children
                    // become nested split buttons.
                    children.AddRange(CreateItems(child, isInsideMenu: true));
                }
                // Assigned as ItemsSource, so the dropdown shows the prebuilt controls themselves,
                // and ClearBindings can still reach them through Items.
                rb.ItemsSource = children;
            }
            return rb;
        }

        /// <summary>
        /// Unlike the split button, a menu button has no command of its own and gets no tooltip,
        /// and its children sit inside a single RibbonGallery.
        /// </summary>
        private static RibbonMenuButton CreateMenuButton(ASRibbonMenuButton item)
        {
            RibbonMenuButton rb = new RibbonMenuButton();
            rb.SetBinding(RibbonMenuButton.LabelProperty,
                new Binding(nameof(ASRibbonMenuButton.Text)) { Source = item });
            rb.SetBinding(RibbonMenuButton.LargeImageSourceProperty,
               item.LargeImageBinding);
            BindingOperations.SetBinding(rb, RibbonMenuButton.LargeImageSourceProperty, item.LargeImageBinding);
            if (item.Children != null && item.Children.Count > 0)
            {
                // The one gallery becomes the menu's only item, and ClearBindings reaches the
                // children through it.
                RibbonGallery gallery = new RibbonGallery();
                List<object> children = new List<object>();
                foreach (var child in item.Children)
                {
                    children.AddRange(CreateItems(child, isInsideMenu: true));
                }
                gallery.ItemsSource = children;
                rb.Items.Add(gallery);
            }
            return rb;
        }

        /// <summary>
        /// Takes ARibbonBase and casts. CreateItems calls it only for an ASRibbonCheckBoxItem, so
        /// the cast result is non-null there. IsChecked uses the model's IsCheckedBinding directly,
        /// and IsEnabled is bound only when a binding is supplied.
        /// </summary>
        private static RibbonCheckBox CreateRibbonCheckBox(ARibbonBase item)
        {
            ASRibbonCheckBoxItem t_item = item as ASRibbonCheckBoxItem;
            RibbonCheckBox t_rb = new RibbonCheckBox();
            Binding t_labelBinding = new Binding { Source = t_item, Path = new PropertyPath(nameof(t_item.Text)) };
            BindingOperations.SetBinding(t_rb, RibbonCheckBox.LabelProperty, t_labelBinding);
            BindingOperations.SetBinding(t_rb, ToggleButton.IsCheckedProperty, t_item.IsCheckedBinding);

            if (t_item.IsEnabledBinding != null)
            {
                BindingOperations.SetBinding(t_rb, IsEnabledProperty, t_item.IsEnabledBinding);
            }

            return t_rb;
        }

        /// <summary>
        /// Uses the same Command and CommandParameter rules as CreateButton, plus optional
        /// IsChecked, background and border bindings.
        /// </summary>
        private static RibbonRadioButton CreateBigRadioButton(ARibbonBigRadioButtonItem rbItem, string groupId)
        {
            RibbonRadioButton rb = new RibbonRadioButton();
            rb.SetBinding(RibbonRadioButton.LabelProperty,
                new Binding(nameof(ARibbonBigRadioButtonItem.Text)) { Source = rbItem });
            rb.SetBinding(RibbonRadioButton.LargeImageSourceProperty,
                new Binding(nameof(ARibbonBigRadioButtonItem.LargeImage)) { Source = rbItem });
            if (rbItem.IsCheckedBinding != null)
            {
                rb.SetBinding(ToggleButton.IsCheckedProperty, rbItem.IsCheckedBinding);
            }
            if (rbItem.CommandBinding != null)
            {
                rb.SetBinding(ButtonBase.CommandProperty, rbItem.CommandBinding);
            }
            else
            {
                rb.SetBinding(ButtonBase.CommandProperty,
                    new Binding(nameof(ARibbonSmallRadioButtonItem.Command)) { Source = rbItem });
            }
            if (rbItem.CommandParameterBinding != null)
            {
                rb.SetBinding(ButtonBase.CommandParameterProperty, rbItem.CommandParameterBinding);
            }
            else
            {
                rb.SetBinding(ButtonBase.CommandParameterProperty,
                    new Binding(nameof(ARibbonSmallRadioButtonItem.CommandParameter)) { Source = rbItem });
            }
            // Background and border are bound only when the model opts in; otherwise the control
            // keeps its styled colours.
            if (rbItem.SetBackgroundColor)
            {
                rb.SetBinding(BackgroundProperty,
                    new Binding(nameof(ARibbonSmallRadioButtonItem.BackgroundColor)) { Source = rbItem });
            }
            if (rbItem.SetBorderColor)
            {
                rb.SetBinding(BorderBrushProperty,
                    new Binding(nameof(ARibbonSmallRadioButtonItem.BorderColor)) { Source = rbItem });
            }

            // Set last as a plain value; every radio from one collection shares the groupId passed
            // down from CreateItems.
            rb.SetValue(RadioButton.GroupNameProperty, groupId);
            return rb;
        }

        /// <summary>
        /// Same pattern as CreateButton for label, large image, command and parameter, with
        /// optional IsChecked, background and border bindings.
        /// </summary>
        private static RibbonToggleButton CreateBigToggleButton(ARibbonBigToggleButtonItem button)
        {
            RibbonToggleButton rb = new RibbonToggleButton();
            AssignUniformTooltipBehavior(rb, button);
            rb.SetBinding(RibbonToggleButton.LabelProperty,
                new Binding(nameof(ARibbonBigToggleButtonItem.Text)) { Source = button });
            rb.SetBinding(RibbonToggleButton.LargeImageSourceProperty,
                new Binding(nameof(ARibbonBigToggleButtonItem.LargeImage)) { Source = button });
            // Without an IsCheckedBinding the checked state lives only in this control, and it is
            // lost when the tabs are rebuilt with new controls.
            if (button.IsCheckedBinding != null)
            {
                rb.SetBinding(ToggleButton.IsCheckedProperty, button.IsCheckedBinding);
            }
            if (button.CommandBinding != null)
            {
                rb.SetBinding(ButtonBase.CommandProperty,
                    button.CommandBinding);
            }
            else
            {
                rb.SetBinding(ButtonBase.CommandProperty,
                    new Binding(nameof(ASRibbonButton.Command)) { Source = button });
            }
            if (button.CommandParameterBinding != null)
            {
                rb.SetBinding(ButtonBase.CommandParameterProperty,
                    button.CommandParameterBinding);
            }
            else
            {
                rb.SetBinding(ButtonBase.CommandParameterProperty,
                    new Binding(nameof(ASRibbonButton.CommandParameter)) { Source = button });
            }
            if (button.SetBackgroundColor)
            {
                rb.SetBinding(BackgroundProperty,
                    new Binding(nameof(ARibbonBigButtonItem.BackgroundColor)) { Source = button });
            }
            if (button.SetBorderColor)
            {
                rb.SetBinding(BorderBrushProperty,
                    new Binding(nameof(ARibbonBigButtonItem.BorderColor)) { Source = button });
            }
            return rb;
        }

        /// <summary>
        /// Small radio: label, small image and alignment bindings, plus optional IsChecked and
        /// colour bindings, but no command binding.
        /// </summary>
        private static RibbonRadioButton CreateRadioButton(ARibbonRadioButtonItem rbItem, string groupId)
        {
            RibbonRadioButton rb = new RibbonRadioButton();
            rb.SetBinding(RibbonRadioButton.LabelProperty,
                new Binding(nameof(ARibbonRadioButtonItem.Text)) { Source = rbItem });
            rb.SetBinding(RibbonRadioButton.SmallImageSourceProperty,
                new Binding(nameof(ARibbonRadioButtonItem.SmallImageSource)) { Source = rbItem });
            if (rbItem.IsCheckedBinding != null)
            {
                rb.SetBinding(ToggleButton.IsCheckedProperty, rbItem.IsCheckedBinding);
            }

            rb.SetBinding(HorizontalAlignmentProperty,
                new Binding(nameof(ARibbonRadioButtonItem.HorizontalAlignment)) { Source = rbItem });

            rb.SetBinding(HorizontalContentAlignmentProperty,
                new Binding(nameof(ARibbonRadioButtonItem.HorizontalContentAlignment)) { Source = rbItem });

            if (rbItem.SetBackgroundColor)
            {
                rb.SetBinding(BackgroundProperty,
                    new Binding(nameof(ARibbonRadioButtonItem.BackgroundColor)) { Source = rbItem });
            }
            if (rbItem.SetBorderColor)
            {
                rb.SetBinding(BorderBrushProperty,
                    new Binding(nameof(ARibbonRadioButtonItem.BorderColor)) { Source = rbItem });
            }

            rb.SetValue(RadioButton.GroupNameProperty, groupId);
            return rb;
        }

        /// <summary>
        /// The combo box shows its choices through a RibbonGallery, so the structure is combo box,
        /// one gallery, one category whose ItemsSource is bound to the model's Items. Replacing the
        /// model's Items value therefore updates the choices, and the selection travels through the
        /// gallery's SelectedItem via the model's SelectedItemBinding.
        /// </summary>
        private static RibbonComboBox CreateRibbonCombobox(ASRibbonComboBox asComboBox)
        {
            RibbonComboBox rb = new RibbonComboBox();
            Binding Labelbinding = new Binding { Source = asComboBox, Path = new PropertyPath(nameof(asComboBox.Text)) };
            BindingOperations.SetBinding(rb, RibbonMenuButton.LabelProperty, Labelbinding);

            Binding binding = new Binding(nameof(asComboBox.Image))
            { Source = asComboBox };
            BindingOperations.SetBinding(rb, RibbonMenuButton.SmallImageSourceProperty, binding);

            RibbonGallery gallery = new RibbonGallery();
            RibbonGalleryCategory category = new RibbonGalleryCategory();
            gallery.ItemsSource = new ObservableCollection<RibbonGalleryCategory>() { category };
            Binding itemsbinding = new Binding(nameof(asComboBox.Items)) { Source = asComboBox };
            BindingOperations.SetBinding(category, ItemsControl.ItemsSourceProperty, itemsbinding);

            rb.ItemsSource = new ObservableCollection<RibbonGallery>() { gallery };
            // Selection is bound on the gallery, not on the combo box, because the gallery is the
            // control that holds the items.
            BindingOperations.SetBinding(gallery, RibbonGallery.SelectedItemProperty,
                asComboBox.SelectedItemBinding);

            return rb;
        }

        /// <summary>
        /// Label is assigned as a value, not bound, so it shows the model's Text as it was at build
        /// time. The image binding is added only if LargeImage is non-null at build time, and the
        /// text binding only if TextBinding is set; otherwise typed text stays in the control.
        /// </summary>
        private static RibbonTextBox CreateRibbonTextBox(ASRibbonTextBox ribbonTextBox)
        {
            RibbonTextBox rb = new RibbonTextBox { Label = ribbonTextBox.Text };

            if (ribbonTextBox.LargeImage != null)
            {
                rb.SetBinding(
                    RibbonTextBox.LargeImageSourceProperty,
                    new Binding(nameof(ribbonTextBox.LargeImage)) { Source = ribbonTextBox });
            }
            if (ribbonTextBox.TextBinding != null)
            {
                BindingOperations.SetBinding(rb,
                    TextBox.TextProperty,
                    ribbonTextBox.TextBinding);
            }
            return rb;
        }

        /// <summary>
        /// Builds a vertical white panel holding a heading, a text box and a button instead of a
        /// ribbon control. Heading, size, wrapping, button label and command are bound by
        /// property-name strings, so renaming those model properties breaks the bindings at run
        /// time without a compile error.
        /// </summary>
        private static StackPanel CreateCustomTextBox(ASRibbonPromptTextBox ribbonCustomTxtBox, bool isFirstChildElement)
        {
            StackPanel container = new StackPanel();

            container.SetValue(StackPanel.OrientationProperty, Orientation.Vertical);
            container.SetValue(Panel.BackgroundProperty, Brushes.White);


            TextBlock headingLabel = new TextBlock();
            headingLabel.SetBinding(System.Windows.Controls.TextBlock.TextProperty, new Binding("Label") { Source = ribbonCustomTxtBox });
            // With isFirstChildElement false, the heading gets a 10-unit gap above it, separating
            // it from the control before it in the group.
            if (!isFirstChildElement) headingLabel.SetValue(FrameworkElement.MarginProperty, new Thickness(0, 10, 0, 0));


            TextBox textBox = new TextBox();
            textBox.SetBinding(System.Windows.Controls.TextBox.TextProperty, new Binding("Text") { Source = ribbonCustomTxtBox });
            textBox.SetBinding(FrameworkElement.WidthProperty, new Binding("Width") { Source = ribbonCustomTxtBox });
            textBox.SetBinding(FrameworkElement.HeightProperty, new Binding("Height") { Source = ribbonCustomTxtBox });
            textBox.SetBinding(System.Windows.Controls.TextBox.TextWrappingProperty, new Binding("TextWrapping") { Source = ribbonCustomTxtBox });
            // Clicking into the box puts the caret after the last character, so new text is
            // appended rather than inserted where the click landed.
            textBox.GotMouseCapture += delegate
            {
                textBox.CaretIndex = textBox.Text.Length;
            };

            BindingOperations.SetBinding(textBox, TextBox.TextProperty, ribbonCustomTxtBox.TextBinding);

            Button button = new Button();
            button.SetBinding(ContentControl.ContentProperty, new Binding("ButtonLabel") { Source = ribbonCustomTxtBox });
            button.SetBinding(ButtonBase.CommandProperty, new Binding("ButtonCommand") { Source = ribbonCustomTxtBox });
            // The button's IsEnabled is driven by the model's ButtonEnabledBinding.
            button.SetBinding(System.Windows.UIElement.IsEnabledProperty, ribbonCustomTxtBox.ButtonEnabledBinding);
            button.SetValue(FrameworkElement.HorizontalAlignmentProperty, HorizontalAlignment.Right);

            // Added in display order: heading, text box, button.
            container.Children.Add(headingLabel);
            container.Children.Add(textBox);
            container.Children.Add(button);

            return container;
        }

        /// <summary>
        /// Removes bindings from a control and, recursively, from every DependencyObject reachable
        /// through an ItemsControl's Items or a Panel's Children, then clears its command bindings.
        /// Discarded tabs are passed through here so they stop tracking the model objects they were
        /// bound to. For a contextual tab, the bindings on its group header control are cleared
        /// too.
        /// </summary>
        private static void ClearBindings(DependencyObject control)
        {
            BindingOperations.ClearAllBindings(control);

            RibbonTab tab = control as RibbonTab;
            // Null-conditional because default tabs and controls that aren't tabs have no
            // contextual group.
            if (tab?.ContextualTabGroup != null)
            {
                BindingOperations.ClearAllBindings(tab.ContextualTabGroup);
            }

            // RibbonTab, RibbonGroup, split and menu buttons, galleries and combo boxes are all
            // ItemsControls, so this branch reaches the controls built from model items.
            if (control is ItemsControl itemsCtrl
                && itemsCtrl.Items != null
                && itemsCtrl.Items.Count > 0)
            {
                foreach (object child in itemsCtrl.Items)
                {
                    if (child is DependencyObject childDO)
                    {
                        ClearBindings(childDO);
                    }
                }
            }

            // Covers the StackPanel from CreateCustomTextBox, whose text box and button are
            // reachable only through Children.
            if (control is Panel panel)
            {
                foreach (object child in panel.Children)
                {
                    if (child is DependencyObject childDO)
                    {
                        ClearBindings(childDO);
                    }
                }
            }

            (control as UIElement)?.CommandBindings.Clear();
        }

        /// <summary>
        /// Rebuilds all contextual tabs whenever ContextGroups is replaced. It first unbinds and
        /// removes the previous tabs, then empties ContextualTabGroups, then creates one tab group
        /// and its tabs for each context group. Setting ContextGroups to null leaves no contextual
        /// tabs.
        /// </summary>
        private static void ContextPagesChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            ASRibbon instance = (ASRibbon)sender;

            foreach (var page in instance.m_ContextualPages)
            {
                ClearBindings(page);
                instance.Items.Remove(page);
            }

            instance.m_ContextualPages.Clear();

            // Clears the whole collection, including any groups added to it from elsewhere, after
            // the old tabs are gone.
            instance.ContextualTabGroups.Clear();

            if (instance.ContextGroups != null)
            {
                foreach (var contextGroup in instance.ContextGroups)
                {
                    RibbonContextualTabGroup tabGroup = new RibbonContextualTabGroup { Header = contextGroup.Header };
                    // The colour is set once from ContextColor, while visibility is bound so the
                    // model can show or hide the group later.
                    tabGroup.Background = new SolidColorBrush { Color = contextGroup.ContextColor };

                    Binding visibilityBinding = new Binding(nameof(contextGroup.Visibility)) { Source = contextGroup };

                    tabGroup.SetBinding(FrameworkElement.VisibilityProperty, visibilityBinding);

                    var pages = instance.ToPages(contextGroup);
                    // The group is added to the ribbon before its tabs are added to Items.
                    instance.ContextualTabGroups.Add(tabGroup);

                    foreach (RibbonTab page in pages)
                    {
                        // The tab is tied to its group only through this header value.
                        page.ContextualTabGroupHeader = tabGroup.Header;
                        instance.Items.Add(page);
                    }
                    // Recorded so the next call can remove exactly these tabs.
                    instance.m_ContextualPages.AddRange(pages);
                }
            }
        }

        /// <summary>
        /// Runs the same remove-then-rebuild cycle as ContextPagesChanged for the ordinary tabs,
        /// leaving contextual tabs in Items alone. New default tabs are appended to the end of
        /// Items, after any tabs already there.
        /// </summary>
        private static void DefaultPagesChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            ASRibbon instance = (ASRibbon)sender;

            // Each old tab is unbound before removal, so its controls stop tracking the old model
            // objects.
            foreach (var page in instance.m_DefaultPages)
            {
                ClearBindings(page);
                instance.Items.Remove(page);
            }

            instance.m_DefaultPages.Clear();

            // DefaultPages is passed to ToPages only when it is set.
            var pages = instance.DefaultPages != null ? instance.ToPages(instance.DefaultPages) : new List<RibbonTab>();

            foreach (RibbonTab page in pages)
            {
                instance.Items.Add(page);
            }

            instance.m_DefaultPages.AddRange(pages);
        }
    }
}
