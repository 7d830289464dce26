/*
 * A WPF combo box for picking AutoCAD colors. Its items sit in an observable Colors list that
 * holds AcadColorWrapper entries, Separator placeholders and a final int 0 standing for the
 * "select color" entry, and ColorComboItemTemplateSelector picks a template for each item type.
 * Picking that last entry opens the AutoCAD ColorDialog, and an accepted color goes through
 * CurrentColor, which selects a matching entry or inserts a new one at the top.
 * IncludeByBlockByLayer hides or restores ByBlock and ByLayer entries in place, so no index moves.
 * AcadColorWrapper turns each AutoCAD color into a cached WPF brush.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Collections.ObjectModel;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    /// <summary>
    /// Interaction logic for ColorComboBox.xaml
    /// </summary>
    public partial class ColorComboBox : System.Windows.Controls.ComboBox
    {
        #region Static Properties

        /// <summary>
        /// Defaults to true; each change runs IncludeByBlockByLayerChangedCallBack on that
        /// instance, which edits only that instance's Colors list.
        /// </summary>
        public static readonly DependencyProperty IncludeByBlockByLayerProperty =
            DependencyProperty.Register("IncludeByBlockByLayer", typeof(bool), typeof(ColorComboBox),
            new UIPropertyMetadata(true, new PropertyChangedCallback(IncludeByBlockByLayerChangedCallBack)));

        private static readonly Autodesk.AutoCAD.Colors.Color mWhiteColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, (Int16)7);

        /// <summary>
        /// One list shared by all instances. The constructor copies its entries, so it has to be
        /// assigned before the first ColorComboBox is created, and later changes to it do not reach
        /// existing instances.
        /// </summary>
        internal static System.Collections.ObjectModel.Collection<AcadColorWrapper> CommonColors 
        {
            get { return mCommonColors; }
            set { mCommonColors = value; }
        }
        #endregion

        #region Static Methods

        public static Autodesk.AutoCAD.Colors.Color WhiteColor
        {
            get
            {
                return mWhiteColor;
            }
        }

        /// <summary>
        /// Replaces entries in place rather than removing them, so mPrevioursIndex and the
        /// last-item check in ColorComboBox_SelectionChanged keep pointing at the same items.
        /// </summary>
        private static void IncludeByBlockByLayerChangedCallBack(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ColorComboBox owner = (ColorComboBox)d;
            if ((bool)e.NewValue)
            {
                // Turning the option back on puts each hidden wrapper back from its Separator's
                // Tag. Separators with no Tag, such as the one CurrentColor inserts, stay as they
                // are.
                for (int i = 0; i < owner.Colors.Count; i++)
                {
                    Separator sep = owner.Colors[i] as Separator;
                    if (sep != null && sep.Tag != null)
                        owner.Colors[i] = sep.Tag;
                }
            }
            else
            {
                for (int i = 0; i < owner.Colors.Count; i++)
                {
                    // For example, turning the option off turns [Red, ByLayer, ByBlock, 0] into
                    // [Red, Sep(Tag=ByLayer), Sep(Tag=ByBlock), 0], and the tagged separators are
                    // drawn with ColorComboEmptyTemplate.
                    AcadColorWrapper acadColor = owner.Colors[i] as AcadColorWrapper;
                    if (acadColor != null && acadColor.IsByBlockOrLayer)
                    {
                        Separator sep = new Separator();
                        sep.Tag = acadColor;
                        owner.Colors[i] = sep;
                    }
                }
            }
        }
        #endregion
                #region Fields

        /// <summary>
        /// The dialog tabs configuration; by default, allow all tabs.
        /// </summary>
        private ColorDialog.ColorTabs mColorTabs = ColorDialog.ColorTabs.ACITab |
                                       ColorDialog.ColorTabs.TrueColorTab |
                                       ColorDialog.ColorTabs.ColorBookTab;

        public ColorComboBox()
        {
            mColors = new Colors();
            foreach(AcadColorWrapper color in CommonColors)
            {
                mColors.Add(color);
            }
            // The trailing int 0 is always the last item, and ColorComboBox_SelectionChanged
            // treats selecting it as the request to open the color dialog.
            mColors.Add(0);
            InitializeComponent();

            // The selector looks its templates up through this instance's resources, which
            // InitializeComponent loads.
            ItemTemplateSelector = new ColorComboItemTemplateSelector(this);
            // Because the list is observable, later in-place replacements and inserts show in the
            // drop-down without setting ItemsSource again.
            ItemsSource = mColors;
        }

        #endregion

        #region Properties
        internal Colors Colors 
        { 
            get { return mColors; } 
        }

        public bool IncludeByBlockByLayer
        {
            get
            {
                return (bool)GetValue(IncludeByBlockByLayerProperty);
            }
            set
            {
                SetValue(IncludeByBlockByLayerProperty, value);
            }
        }

        public Autodesk.AutoCAD.Colors.Color CurrentColor 
        {
            // Returns the color of the selected entry; the cast expects the selection to be an
            // AcadColorWrapper, not a separator or the trailing select entry.
            get { return ((AcadColorWrapper)mColors[SelectedIndex]).AcadColor; }
            set 
            {
                // First looks for an existing wrapper whose color compares equal with == and just
                // selects it.
                for (int i = 0; i < mColors.Count; i++)
                {
                    AcadColorWrapper color = mColors[i] as AcadColorWrapper;
                    if (color != null && color.AcadColor == value)
                    {
                        SelectedIndex = i;
                        return;
                    }
                }
                // If nothing matches, the first custom color also adds one untagged Separator at
                // the top, and mbHasSeparator stops a second one being added. For example, [Red,
                // Blue, 0] becomes [Custom, Sep, Red, Blue, 0], and the next custom color gives
                // [Custom2, Custom, Sep, Red, Blue, 0].
                if (!mbHasSeparator)
                {
                    mColors.Insert(0, new Separator());
                    mbHasSeparator = true;
                }
                mColors.Insert(0, new AcadColorWrapper(value));
                SelectedIndex = 0;
            }
        }
        #endregion

        #region Methods
        private void ColorComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (SelectedIndex == Items.Count - 1)
            {
                ColorDialog dialog = new ColorDialog();
                dialog.IncludeByBlockByLayer = IncludeByBlockByLayer;
                dialog.SetDialogTabs(mColorTabs);
                // Seeds the dialog with the entry that was selected before the select entry was
                // picked, if that entry is a color.
                if (mPrevioursIndex >= 0 && mPrevioursIndex < mColors.Count)
                {
                    AcadColorWrapper currentColor = mColors[mPrevioursIndex] as AcadColorWrapper;
                    if (currentColor != null)
                        dialog.Color = currentColor.AcadColor;
                }
                if (dialog.ShowModal().GetValueOrDefault())
                {
                    // This may insert new entries at the top; the select entry moves down but
                    // stays last.
                    CurrentColor = dialog.Color;
                }
                else
                {
                    // Cancelling returns to the previous selection. Setting SelectedIndex raises
                    // SelectionChanged again, and that nested call only records the index because
                    // it is no longer the last one.
                    SelectedIndex = mPrevioursIndex;
                }
            }
            // The recorded index seeds the next dialog and is where a cancel returns to.
            mPrevioursIndex = SelectedIndex;
        }

        /// <summary>
        /// Only stored here; it takes effect the next time the dialog opens.
        /// </summary>
        public void SetColorTabs(ColorDialog.ColorTabs colorTabs)
        {
            mColorTabs = colorTabs;
        }
        #endregion

        #region private fields
        private Colors mColors;
        /// <summary>
        /// Starts at 0, so the first dialog is seeded from the first entry when that entry is a
        /// color.
        /// </summary>
        private int mPrevioursIndex;
        private bool mbHasSeparator;
        private static Collection<AcadColorWrapper> mCommonColors = null;
        #endregion
    }

    
    internal class AcadColorWrapper
    {
        private System.Windows.Media.Brush mBrush;
        private readonly Autodesk.AutoCAD.Colors.Color mAcadColor;

        public AcadColorWrapper(Autodesk.AutoCAD.Colors.Color acadColor)
        {
            mAcadColor = acadColor;
        }

        public string Name
        {
            get
            {
                return mAcadColor.ColorNameForDisplay;
            }
        }

        public Autodesk.AutoCAD.Colors.Color AcadColor
        {
            get
            {
                return mAcadColor;
            }
        }

        public bool IsByBlockOrLayer { get { return mAcadColor.IsByBlock || mAcadColor.IsByLayer; } }

        /// <summary>
        /// The brush is built on the first read and then kept, so a ByLayer entry keeps the current
        /// layer's color as it was at that moment.
        /// </summary>
        public System.Windows.Media.Brush Brush
        {
            get
            {
                if (mBrush == null)
                    InitializeBrush();
                return mBrush;
            }
        }

        private void InitializeBrush()
        {
            mBrush = new SolidColorBrush(ConvertColor(mAcadColor));
        }

        private System.Windows.Media.Color ConvertColor(Autodesk.AutoCAD.Colors.Color acadColor)
        {
            // Any color method not handled below keeps this white default; None and ByBlock are
            // also shown as white.
            System.Windows.Media.Color mediaColor = System.Windows.Media.Colors.White;
            if (acadColor.IsByColor)
            {
                mediaColor = System.Windows.Media.Color.FromRgb(acadColor.Red, acadColor.Green, acadColor.Blue);
            }
            else if (acadColor.IsNone)
            {
                mediaColor = System.Windows.Media.Color.FromRgb(255, 255, 255);
            }
            else if (acadColor.IsByBlock)
            {
                mediaColor = System.Windows.Media.Color.FromRgb(255, 255, 255);
            }
            else if (acadColor.IsByLayer)
            {
                // ByLayer reads the color of the active drawing's current layer (Clayer) through a
                // read-only open-close transaction.
                Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                Database db = doc != null ? doc.Database : null;
                if (db != null)
                {
                    Autodesk.AutoCAD.Colors.Color layerColor = Autodesk.AutoCAD.Colors.Color.FromRgb(255, 255, 255);
                    using (OpenCloseTransaction tr = db.TransactionManager.StartOpenCloseTransaction())
                    {
                        using (LayerTableRecord ltr = (LayerTableRecord)tr.GetObject(db.Clayer, OpenMode.ForRead))
                        {
                            layerColor = ltr.Color;
                        }
                        tr.Commit();
                    }
                    // A layer color that is not itself ByLayer goes through this method again; for
                    // example, an ACI layer color takes the ByAci branch. Otherwise the white
                    // default stays.
                    if (!layerColor.IsByLayer)
                        mediaColor = ConvertColor(layerColor);
                }
                else
                {
                    // With no active document, or no database, the entry is shown as white.
                    mediaColor = System.Windows.Media.Color.FromRgb(255, 255, 255);
                }
            }
            else if (acadColor.IsByAci)
            {
                // ACI colors take their RGB from ColorValue.
                System.Drawing.Color systemColor = acadColor.ColorValue;
                mediaColor = System.Windows.Media.Color.FromRgb(systemColor.R, systemColor.G, systemColor.B);
            }
            return mediaColor;
        }
    }

    internal class ColorComboItemTemplateSelector : System.Windows.Controls.DataTemplateSelector
    {
        private readonly ColorComboBox mOwnerComboBox;

        public ColorComboItemTemplateSelector(ColorComboBox ownerComboBox)
        {
            mOwnerComboBox = ownerComboBox;
        }

        /// <summary>
        /// Maps each item type to a template: untagged Separators are real dividers, tagged ones
        /// are hidden ByBlock/ByLayer entries, wrappers are colors and an int is the select entry.
        /// Anything else returns null, which leaves the default template.
        /// </summary>
        public override DataTemplate SelectTemplate(Object item, DependencyObject container)
        {
            if (mOwnerComboBox == null)
                return null;

            if (item is Separator)
            {
                if (((Separator)item).Tag == null)
                    return (DataTemplate)mOwnerComboBox.FindResource("ColorComboSeparatorTemplate");
                else
                    return (DataTemplate)mOwnerComboBox.FindResource("ColorComboEmptyTemplate");
            }

            if (item is AcadColorWrapper)
                return (DataTemplate)mOwnerComboBox.FindResource("ColorComboAcadColorTemplate");

            if (item is Int32)
                return (DataTemplate)mOwnerComboBox.FindResource("ColorComboSelectColorTemplate");

            return null;
        }
    }

    /// <summary>
    /// A collection of object, so wrappers, separators and the int entry can share one list, and
    /// every change notifies the bound combo box.
    /// </summary>
    internal class Colors : System.Collections.ObjectModel.ObservableCollection<Object>
    {
        public Colors()
            : base()
        {
        }
    }
}
