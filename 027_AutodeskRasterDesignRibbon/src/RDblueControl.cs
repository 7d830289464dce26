/*
 * Binds Raster Design variables to ribbon and WPF controls in both directions. Ribbon items and
 * toggle buttons copy their settings in CopyFrom, pull current values from AeciRibbonDataManager,
 * register with RDContMgd and listen on AeciRibbonEventManager, which calls valueChange when a
 * watched variable changes. User edits go back through OnMainPropertyChanged and SetUIPropertyToRD
 * to setValue. IgnoreValueChange is raised while a value from Raster Design is copied into a
 * control, so it is not written back. A second, dependent variable only switches IsEnabled. The
 * text boxes filter keys and commit through an RDTextBoxCont found by RDID, and the color button
 * paints an integer color.
 */
using Autodesk.AutoCAD.Windows;
using Autodesk.RasterDesign.ApplicationServices;
using Autodesk.Windows;
using System;
using System.Windows.Input;

namespace Autodesk.RasterDesign.Ribbon
{
    /// <summary>
    /// Base for ribbon command items tied to one variable (VarName) and optionally to a second one
    /// (DependVarName) that only controls IsEnabled. Subclasses store the incoming value in
    /// SetUIContFromRDProperty and may override the two conversion hooks at the end.
    /// </summary>
    public abstract class RDRibbonItem : RibbonCommandItem, IRDRibbonItem, AeciIValueReactor
    {
        /// <summary>
        /// When true, IsEnabled follows the dependent variable's bool value; when false it is
        /// inverted, e.g. a dependent value of true disables the item.
        /// </summary>
        public bool DependCheckedEnableProperty = true;
        public string VarNameProperty;
        public string DependVarNameProperty;
        public string RDIDProperty;
        private string m_ToolTipResName;
        public abstract void SetUIContFromRDProperty(string varName, object value);
        public string ToolTipResName
        {
            get { return m_ToolTipResName; }
            set
            {
                m_ToolTipResName = value;
                NotifyPropertyChanged("ToolTipResName");
            }
        }

        /// <summary>
        /// A new ToolTipResName reaches this method through NotifyPropertyChanged in its setter.
        /// The name is looked up with RibbonArx.GetResourceString, and the text is wrapped in an
        /// RDToolTip only if the lookup returns some. A null or empty name, or an empty lookup,
        /// leaves the current ToolTip untouched.
        /// </summary>
        protected override void OnPropertyChanged(string propertyName)
        {
            base.OnPropertyChanged(propertyName);

            if (propertyName == "ToolTipResName" && !string.IsNullOrEmpty(ToolTipResName))
            {
                string tooltipstr = RibbonArx.GetResourceString(ToolTipResName);
                if (!string.IsNullOrEmpty(tooltipstr))
                {
                    ToolTip = new RDToolTip(tooltipstr);
                }
            }
        }

        /// <summary>
        /// Runs when a configured item is cloned. The settings are copied first because OnInit
        /// reads VarName and DependVarName to pull the current values, so the clone shows them at
        /// once. The item is then registered with RDContMgd, and listeners are added for each
        /// non-empty variable name so later changes reach valueChange.
        /// </summary>
        public override void CopyFrom(RibbonItem source)
        {
            base.CopyFrom(source);
            RDRibbonItem src = source as RDRibbonItem;
            VarName = src.VarName;
            DependCheckedEnable = src.DependCheckedEnable;
            RDID = src.RDID;
            DependVarName = src.DependVarName;
            ToolTipResName = src.ToolTipResName;
            OnInit();
            RDContMgd.AddItem(this);
            if (!string.IsNullOrEmpty(DependVarName)) AeciRibbonEventManager.addListener(this, DependVarName);
            if (!string.IsNullOrEmpty(VarName)) AeciRibbonEventManager.addListener(this, VarName);
        }

        public string VarName
        {
            get { return VarNameProperty; }
            set
            {
                VarNameProperty = value;
                NotifyPropertyChanged("VarName");
            }
        }


        public string DependVarName
        {
            get { return DependVarNameProperty; }
            set
            {
                DependVarNameProperty = value;
                NotifyPropertyChanged("DependVarName");
            }
        }

        public string RDID
        {
            get { return RDIDProperty; }
            set
            {
                RDIDProperty = value;
                NotifyPropertyChanged("RDID");
            }
        }

        /// <summary>
        /// Notifies only on a real change; the string properties above notify on every set.
        /// </summary>
        public bool DependCheckedEnable
        {
            get { return DependCheckedEnableProperty; }
            set
            {
                if (DependCheckedEnableProperty != value)
                {
                    DependCheckedEnableProperty = value;
                    NotifyPropertyChanged("DependCheckedEnable");
                }
            }
        }

        protected virtual void OnInit()
        {
            GetAllValuesFromRD();
        }
        /// <summary>
        /// Refreshes only the variable named by varName; a null or empty name falls back to
        /// refreshing both. A name matching neither VarName nor DependVarName changes nothing.
        /// </summary>
        public void GetOneValueFromRD(string varName)
        {
            if (string.IsNullOrEmpty(varName))
            {
                GetAllValuesFromRD();
                return;
            }
            GetVarValueMethod(false, varName);
        }

        public void GetAllValuesFromRD()
        {
            GetVarValueMethod(true, null);
        }

        public virtual void SetRDID(string rdID)
        {
            RDID = rdID;
        }

        /// <summary>
        /// Called by AeciRibbonEventManager for each variable name this item was registered under
        /// in CopyFrom.
        /// </summary>
        void AeciIValueReactor.valueChange(string varName)
        {
            GetOneValueFromRD(varName);
        }

        #region Implement base class methods

        /// <summary>
        /// Writes a UI value back to Raster Design after PropertyToRDValueOb. It does nothing while
        /// IgnoreValueChange is set, which stops a value just received from being sent straight
        /// back. If setValue throws, the error only goes to the debug output and the control keeps
        /// the value that was not stored.
        /// </summary>
        public virtual void SetUIPropertyToRD(string varName, object value)
        {
            if (this.IgnoreValueChange) return;

            try
            {
                AeciRibbonDataManager.setValue(varName, PropertyToRDValueOb(value));
            }
            catch (Exception ex)
            {
                System.Diagnostics.Debug.WriteLine(ex.Message + ex.StackTrace);
            }
        }

        /// <summary>
        /// Raised only around the SetUIContFromRD calls in GetVarValueMethod.
        /// </summary>
        private bool mIgnoreValueChange = false;

        public bool IgnoreValueChange
        {
            get { return mIgnoreValueChange; }
            set
            {
                mIgnoreValueChange = value;
            }
        }

        /// <summary>
        /// With getAll true both variables are read; otherwise only the one whose name equals
        /// inVarName, compared case-sensitively. A null result from getValue leaves the control as
        /// it is.
        /// </summary>
        public virtual void GetVarValueMethod(bool getAll, string inVarName)
        {
            if (!string.IsNullOrEmpty(VarName))
            {
                if (getAll || VarName.Equals(inVarName))
                {
                    object ob = AeciRibbonDataManager.getValue(VarName);
                    if (ob != null)
                    {
                        // The subclass setter called below would otherwise push this same value
                        // back through SetUIPropertyToRD.
                        IgnoreValueChange = true;

                        SetUIContFromRD(VarName, ob);

                        IgnoreValueChange = false;
                    }
                }
            }

            if (!string.IsNullOrEmpty(DependVarName))
            {
                if (getAll || DependVarName.Equals(inVarName))
                {
                    // If the dependent value is not a bool the cast throws; the exception is
                    // swallowed and IsEnabled keeps its previous state.
                    try
                    {
                        object ob = AeciRibbonDataManager.getValue(DependVarName);
                        if (ob != null)
                        {
                            if (DependCheckedEnable)
                                this.IsEnabled = (bool)ob;
                            else
                                this.IsEnabled = !((bool)ob);
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        /// <summary>
        /// The raw value passes through RDValueToPropertyOb first, so subclasses only see the
        /// converted type.
        /// </summary>
        public virtual void SetUIContFromRD(string varName, object ob)
        {
            SetUIContFromRDProperty(varName, RDValueToPropertyOb(ob));
        }

        /// <summary>
        /// Identity by default; override to map between the UI property type and the type
        /// AeciRibbonDataManager stores.
        /// </summary>
        public virtual object PropertyToRDValueOb(object ob)
        {
            return ob;
        }

        public virtual object RDValueToPropertyOb(object ob)
        {
            return ob;
        }
        #endregion
    }

    /// <summary>
    /// Item whose state is a single bool, VarValueBool. A UI change is pushed to VarName, while a
    /// value coming from Raster Design is set with that push suppressed.
    /// </summary>
    public abstract class RDRibbonItem_ValueBool : RDRibbonItem
    {
        public RDRibbonItem_ValueBool()
            : base()
        {
        }

        private bool VarValueBoolProperty;
        public bool VarValueBool
        {
            get { return VarValueBoolProperty; }
            set
            {
                // Setting an equal value neither notifies nor writes to Raster Design.
                if (VarValueBoolProperty != value)
                {
                    VarValueBoolProperty = value;
                    NotifyPropertyChanged("VarValueBool");
                    OnMainPropertyChanged();
                }
            }
        }

        public virtual void OnMainPropertyChanged()
        {
            // Repeats the guard that SetUIPropertyToRD also applies.
            if (this.IgnoreValueChange) return;
            SetUIPropertyToRD(this.VarName, this.VarValueBool);
        }

        public override void SetUIContFromRDProperty(string varName, object value)
        {
            // Acts only when varName is exactly VarName (ordinal comparison), and the value must
            // be a boxed bool or the cast throws.
            if (string.Compare(this.VarName, varName, StringComparison.Ordinal) == 0)
            {
                bool pn = (bool)value;

                if (pn != this.VarValueBool)
                {
                    this.VarValueBool = pn;
                }
            }
        }
    }

    public class RDRibbonItem_ValueString : RDRibbonItem
    {
        public string VarValueStringProperty;
        public virtual string VarValueString
        {
            get { return VarValueStringProperty; }
            set
            {
                if (VarValueStringProperty != value)
                {
                    VarValueStringProperty = value;
                    NotifyPropertyChanged("VarValueString");
                    OnMainPropertyChanged();
                }
            }
        }

        /// <summary>
        /// There is no IgnoreValueChange check here; the guard inside SetUIPropertyToRD stops
        /// writes while values from Raster Design are being applied.
        /// </summary>
        public virtual void OnMainPropertyChanged()
        {
            SetUIPropertyToRD(this.VarName, this.VarValueString);
        }

        public override void SetUIContFromRDProperty(string varName, object value)
        {
            if (string.Compare(this.VarName, varName, StringComparison.Ordinal) == 0)
            {
                string ps = (string)value;
                // ps cannot be null because RDValueToPropertyOb returns ToString(). The initially
                // null VarValueString therefore compares unequal, and the first pulled value is
                // always taken.
                if (!ps.Equals(this.VarValueString))
                {
                    this.VarValueString = ps;
                }
            }
        }
        /// <summary>
        /// Any value arrives as text, e.g. an int 5 becomes "5".
        /// </summary>
        public override object RDValueToPropertyOb(object ob)
        {
            return ob.ToString();
        }
    }

    public class RDRibbonItem_ValueInt : RDRibbonItem
    {
        /// <summary>
        /// Value held until the first successful pull from Raster Design.
        /// </summary>
        public int VarValueIntProperty = 123;
        public int VarValueInt
        {
            get { return VarValueIntProperty; }
            set
            {
                if (VarValueIntProperty != value)
                {
                    VarValueIntProperty = value;
                    NotifyPropertyChanged("VarValueInt");
                    OnMainPropertyChanged();
                }
            }
        }

        public virtual void OnMainPropertyChanged()
        {
            SetUIPropertyToRD(VarName, VarValueInt);
        }

        public override void SetUIContFromRDProperty(string varName, object value)
        {
            if (string.Compare(this.VarName, varName, StringComparison.Ordinal) == 0)
            {
                // The value must be a boxed int; unboxing any other numeric type throws.
                int pn = (int)value;

                if (!pn.Equals(this.VarValueInt))
                {
                    this.VarValueInt = pn;
                }
            }
        }
    }

    /// <summary>
    /// Tooltip with body text only: no title and help turned off.
    /// </summary>
    public class RDToolTip : RibbonToolTip
    {
        public RDToolTip(string sContent)
        {
            Title = null;
            Content = sContent;
            IsHelpEnabled = false;
        }
    }

    /// <summary>
    /// Adds decimal points to the integer key filter. The base handler marks period keys handled,
    /// and this override clears that for an unshifted main-keyboard period and for the numpad
    /// decimal key.
    /// </summary>
    public class RDTextBox_Double : RDTextBox_Int
    {
        public override void RDTextBox_Int_KeyDown(System.Object sender, System.Windows.Input.KeyEventArgs e)
        {
            base.RDTextBox_Int_KeyDown(sender, e);

            // Only keys the base rejected are reconsidered. For example, '.' without Shift comes
            // back Handled true and is set to false here, while Shift plus period stays rejected.
            if (e.Handled)
            {
                if (!isKeyShiftPressed() && e.Key == System.Windows.Input.Key.OemPeriod)
                {
                    e.Handled = false;
                    return;
                }
                if (e.Key == System.Windows.Input.Key.Decimal)
                {
                    e.Handled = false;
                    return;
                }
            }
        }
    }


    public class RDTextBox_Int : RDTextBox
    {
        /// <summary>
        /// True when either Shift key reports exactly KeyStates.Down; used to tell digits from the
        /// symbols on the same top-row keys.
        /// </summary>
        public static bool isKeyShiftPressed()
        {
            if (Keyboard.GetKeyStates(System.Windows.Input.Key.RightShift) == System.Windows.Input.KeyStates.Down || Keyboard.GetKeyStates(System.Windows.Input.Key.LeftShift) == System.Windows.Input.KeyStates.Down)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Starts from Handled false. Escape or Cancel restores the committed text and Return
        /// commits it, both leaving Handled false. Top-row digits pass unless Shift is held; numpad
        /// digits, Add, Subtract, NumLock, OemPlus and OemMinus also pass; every other key is
        /// marked handled.
        /// </summary>
        public override void RDTextBox_Int_KeyDown(System.Object sender, System.Windows.Input.KeyEventArgs e)
        {
            e.Handled = false;

            if (e.Key == System.Windows.Input.Key.Cancel || e.Key == System.Windows.Input.Key.Escape)
            {
                this.OnCancelInput();
                return;
            }
            else if (e.Key == System.Windows.Input.Key.Return)
            {
                this.OnReturnInput();
                return;
            }

            if (e.Key >= Key.D0 && e.Key <= Key.D9)
            {
                if (isKeyShiftPressed())
                {
                    e.Handled = true;
                    return;
                }
            }
            else if (e.Key >= Key.NumPad0 && e.Key <= Key.NumPad9)
            {

            }
            else if (e.Key == Key.Add || e.Key == Key.Subtract || e.Key == Key.NumLock || e.Key == Key.OemPlus || e.Key == Key.OemMinus)
            {

            }
            else
            {
                e.Handled = true;
            }
        }
    }
    /// <summary>
    /// WPF text box tied to a Raster Design value through an RDTextBoxCont looked up by RDID. It
    /// keeps the last committed text in m_Content, commits on Return or when focus or capture is
    /// lost, and restores m_Content on Escape or when the container rejects the text.
    /// </summary>
    public class RDTextBox : System.Windows.Controls.TextBox
    {

        /// <summary>
        /// Defaults to an empty string and is inherited down the element tree; the box only talks
        /// to its container when both UIVarName and RDID are non-empty.
        /// </summary>
        public static readonly System.Windows.DependencyProperty UIVarNameProperty = System.Windows.DependencyProperty.Register("UIVarName", typeof(string), typeof(RDTextBox), new System.Windows.FrameworkPropertyMetadata("", System.Windows.FrameworkPropertyMetadataOptions.AffectsMeasure | System.Windows.FrameworkPropertyMetadataOptions.AffectsArrange | System.Windows.FrameworkPropertyMetadataOptions.AffectsParentMeasure | System.Windows.FrameworkPropertyMetadataOptions.AffectsParentArrange | System.Windows.FrameworkPropertyMetadataOptions.Inherits));

        public static readonly System.Windows.DependencyProperty RDIDProperty = System.Windows.DependencyProperty.Register("RDID", typeof(string), typeof(RDTextBox), new System.Windows.FrameworkPropertyMetadata("", System.Windows.FrameworkPropertyMetadataOptions.AffectsMeasure | System.Windows.FrameworkPropertyMetadataOptions.AffectsArrange | System.Windows.FrameworkPropertyMetadataOptions.AffectsParentMeasure | System.Windows.FrameworkPropertyMetadataOptions.AffectsParentArrange | System.Windows.FrameworkPropertyMetadataOptions.Inherits));

        /// <summary>
        /// All four loss events commit, and they can fire back to back; the later calls find
        /// m_Content equal to Text and do nothing.
        /// </summary>
        public RDTextBox()
            : base()
        {
            // The handler is virtual, so subclasses change key filtering by overriding
            // RDTextBox_Int_KeyDown, and the most derived override is the one that runs.
            this.KeyDown += new System.Windows.Input.KeyEventHandler(RDTextBox_Int_KeyDown);
            this.LostFocus += new System.Windows.RoutedEventHandler(this.RDTextBox_LostFocus);
            this.LostMouseCapture += new System.Windows.Input.MouseEventHandler(this.RDTextBox_LostMouseCapture);
            this.LostStylusCapture += new System.Windows.Input.StylusEventHandler(this.RDTextBox_LostStylusCapture);
            this.LostKeyboardFocus += new System.Windows.Input.KeyboardFocusChangedEventHandler(this.RDTextBox_LostKeyboardFocus);
        }

        private void RDTextBox_LostKeyboardFocus(object sender, System.Windows.Input.KeyboardFocusChangedEventArgs e)
        {
            this.OnReturnInput();
        }

        private void RDTextBox_LostStylusCapture(object sender, System.Windows.Input.StylusEventArgs e)
        {
            this.OnReturnInput();
        }

        private void RDTextBox_LostMouseCapture(object sender, System.Windows.Input.MouseEventArgs e)
        {
            this.OnReturnInput();
        }

        private void RDTextBox_LostFocus(object sender, System.Windows.RoutedEventArgs e)
        {
            this.OnReturnInput();
        }

        /// <summary>
        /// Only maps Escape or Cancel to OnCancelInput and Return to OnReturnInput; other keys pass
        /// untouched.
        /// </summary>
        public virtual void RDTextBox_Int_KeyDown(System.Object sender, System.Windows.Input.KeyEventArgs e)
        {
            if (e.Key == System.Windows.Input.Key.Cancel || e.Key == System.Windows.Input.Key.Escape)
            {
                this.OnCancelInput();
                return;
            }
            else if (e.Key == System.Windows.Input.Key.Return)
            {
                this.OnReturnInput();
                return;
            }
        }

        /// <summary>
        /// Last text accepted by the container. Empty means not yet known, and Varify_m_Content
        /// fills it when it is first needed.
        /// </summary>
        protected string m_Content = "";

        /// <summary>
        /// Seeds m_Content from the container's VarValueString the first time it is needed, so
        /// Escape before any commit restores the stored value instead of clearing the box. The
        /// container found for RDID must be an RDTextBoxCont or the cast throws.
        /// </summary>
        public void Varify_m_Content()
        {
            if (string.IsNullOrEmpty(m_Content) && !string.IsNullOrEmpty(this.UIVarName) && !string.IsNullOrEmpty(this.RDID))
            {
                RDTextBoxCont cont = (RDTextBoxCont)RDContMgd.GetContByRDID(this.RDID);
                m_Content = cont.VarValueString;
            }
        }

        public string UIVarName
        {
            get { return (string)GetValue(UIVarNameProperty); }
            set { SetValue(UIVarNameProperty, value); }
        }


        public string RDID
        {
            get { return (string)GetValue(RDIDProperty); }
            set { SetValue(RDIDProperty, value); }
        }

        /// <summary>
        /// Puts the last committed value back into the box.
        /// </summary>
        public virtual void OnCancelInput()
        {
            Varify_m_Content();
            this.Text = m_Content;
        }

        /// <summary>
        /// Commits only when Text differs from m_Content. The container validates and formats the
        /// text, and the formatted string becomes the box text, m_Content and cont.VarValueString.
        /// Rejected text, or any exception from lookup, validation or formatting, reverts to
        /// m_Content.
        /// </summary>
        public virtual void OnReturnInput()
        {
            Varify_m_Content();

            if (!m_Content.Equals(this.Text))
            {
                try
                {
                    // Without both keys there is no container to commit to, so the edit stays as
                    // typed.
                    if (string.IsNullOrEmpty(this.UIVarName) || string.IsNullOrEmpty(this.RDID))
                    {
                        return;
                    }

                    RDTextBoxCont cont = (RDTextBoxCont)RDContMgd.GetContByRDID(this.RDID);
                    if (cont.ValidateTextContent(this.Text))
                    {
                        // Text is replaced with the formatted form first, so m_Content and the
                        // container receive the formatted string rather than what was typed.
                        this.Text = cont.FormatTextContent(this.Text);
                        m_Content = this.Text;
                        cont.VarValueString = this.Text;
                    }
                    else
                    {
                        OnCancelInput();
                    }
                }
                catch (Exception)
                {
                    OnCancelInput();
                }
            }
        }

        /// <summary>
        /// Whenever the text becomes equal to the container's current VarValueString, it is
        /// recorded as committed. Text set to match the container is then not treated as an edit on
        /// the next Return or focus loss.
        /// </summary>
        protected override void OnTextChanged(System.Windows.Controls.TextChangedEventArgs e)
        {
            base.OnTextChanged(e);

            if (!string.IsNullOrEmpty(this.UIVarName) && !string.IsNullOrEmpty(this.RDID))
            {
                RDTextBoxCont cont = (RDTextBoxCont)RDContMgd.GetContByRDID(this.RDID);
                if (cont.VarValueString.Equals(this.Text))
                    m_Content = this.Text;
            }
        }
    }

    /// <summary>
    /// Button whose background shows an integer AutoCAD color held in UIVarValueInt; clicking it
    /// runs the IREMCOLOR command.
    /// </summary>
    public class RDButtonColor : System.Windows.Controls.Button
    {
        public static readonly System.Windows.DependencyProperty UIVarNameProperty = System.Windows.DependencyProperty.Register("UIVarName", typeof(string), typeof(RDButtonColor), new System.Windows.FrameworkPropertyMetadata("", System.Windows.FrameworkPropertyMetadataOptions.AffectsMeasure | System.Windows.FrameworkPropertyMetadataOptions.AffectsArrange | System.Windows.FrameworkPropertyMetadataOptions.AffectsParentMeasure | System.Windows.FrameworkPropertyMetadataOptions.AffectsParentArrange | System.Windows.FrameworkPropertyMetadataOptions.Inherits));

        public static readonly System.Windows.DependencyProperty RDIDProperty = System.Windows.DependencyProperty.Register("RDID", typeof(string), typeof(RDButtonColor), new System.Windows.FrameworkPropertyMetadata("", System.Windows.FrameworkPropertyMetadataOptions.AffectsMeasure | System.Windows.FrameworkPropertyMetadataOptions.AffectsArrange | System.Windows.FrameworkPropertyMetadataOptions.AffectsParentMeasure | System.Windows.FrameworkPropertyMetadataOptions.AffectsParentArrange | System.Windows.FrameworkPropertyMetadataOptions.Inherits));

        /// <summary>
        /// Changing UIVarValueInt repaints the button through PropertyValueChanged; the default 249
        /// stays in use until a value is set.
        /// </summary>
        public static readonly System.Windows.DependencyProperty UIVarValueIntProperty =
            System.Windows.DependencyProperty.Register("UIVarValueInt", typeof(int), typeof(RDButtonColor), new System.Windows.FrameworkPropertyMetadata(249, System.Windows.FrameworkPropertyMetadataOptions.AffectsMeasure | System.Windows.FrameworkPropertyMetadataOptions.AffectsArrange | System.Windows.FrameworkPropertyMetadataOptions.AffectsParentMeasure | System.Windows.FrameworkPropertyMetadataOptions.AffectsParentArrange | System.Windows.FrameworkPropertyMetadataOptions.Inherits, new System.Windows.PropertyChangedCallback(PropertyValueChanged)));

        private static void PropertyValueChanged(System.Windows.DependencyObject obj, System.Windows.DependencyPropertyChangedEventArgs arsgs)
        {
            try
            {
                // Repaints with the new UIVarValueInt. Any exception, including obj not being an
                // RDButtonColor, is swallowed and the old background stays.
                if (arsgs.OldValue != arsgs.NewValue)
                {
                    (obj as RDButtonColor).SetColor((obj as RDButtonColor).UIVarValueInt);
                }
            }
            catch (Exception)
            {

            }
        }

        public string UIVarName
        {
            get { return (string)GetValue(UIVarNameProperty); }
            set { SetValue(UIVarNameProperty, value); }
        }

        public string RDID
        {
            get { return (string)GetValue(RDIDProperty); }
            set { SetValue(RDIDProperty, value); }
        }

        public int UIVarValueInt
        {
            get { return (int)GetValue(UIVarValueIntProperty); }
            set { SetValue(UIVarValueIntProperty, value); }
        }

        /// <summary>
        /// The int goes through TrueColorTransfer into an EntityColor. A ColorDialog, which is
        /// never shown, turns it into an AutoCAD Color, whose ColorValue supplies the ARGB bytes
        /// for a solid brush. Any failure leaves the background unchanged.
        /// </summary>
        public void SetColor(int trueColor)
        {
            try
            {
                trueColor = TrueColorTransfer(trueColor);
                Autodesk.AutoCAD.Colors.EntityColor clrPrev = new Autodesk.AutoCAD.Colors.EntityColor(trueColor);
                ColorDialog dlg = new ColorDialog();
                dlg.IncludeByBlockByLayer = false;
                dlg.Color = Autodesk.AutoCAD.Colors.Color.FromEntityColor(clrPrev);
                System.Windows.Media.SolidColorBrush brush = new System.Windows.Media.SolidColorBrush();
                brush.Color = new System.Windows.Media.Color() { A = dlg.Color.ColorValue.A, R = dlg.Color.ColorValue.R, G = dlg.Color.ColorValue.G, B = dlg.Color.ColorValue.B };
                this.Background = brush;
            }
            catch (Exception)
            {

            }
        }
        /// <summary>
        /// When the top byte is 195, the low byte is passed to EntityColor.LookUpRgb and the result
        /// is ORed with 0xC2000000; e.g. 0xC3000007 becomes LookUpRgb(7) | 0xC2000000. Any other
        /// top byte passes through unchanged.
        /// </summary>
        private int TrueColorTransfer(int trueColor)
        {
            if ((byte)(trueColor >> 24) == 195)
            {
                trueColor = Autodesk.AutoCAD.Colors.EntityColor.LookUpRgb((byte)trueColor);
                trueColor |= unchecked((int)0xC2000000);
            }
            return trueColor;
        }

        /// <summary>
        /// After the base click handling, IREMCOLOR is queued on the active document with
        /// activation and echo on; the trailing space ends the command name. If there is no active
        /// document or the call throws, the exception is swallowed.
        /// </summary>
        protected override void OnClick()
        {
            try
            {
                base.OnClick();
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("IREMCOLOR ", true, false, true);
            }
            catch (Exception)
            {

            }
        }
    }

    /// <summary>
    /// Same two-variable binding as RDRibbonItem, but built on RibbonToggleButton; it also resolves
    /// TextResName alongside ToolTipResName.
    /// </summary>
    public abstract class RDRibbonToggleButton_abstract : Autodesk.Windows.RibbonToggleButton, IRDRibbonItem, Autodesk.RasterDesign.ApplicationServices.AeciIValueReactor
    {
        public string VarNameProperty;
        public string DependVarNameProperty;
        public string RDIDProperty;
        /// <summary>
        /// Plain auto-properties without change notification; they only become a tooltip and text
        /// inside OnInitialized.
        /// </summary>
        public string ToolTipResName { get; set; }
        public string TextResName { get; set; }
        public abstract void SetUIContFromRDProperty(string varName, object value);

        /// <summary>
        /// Each resource name is looked up once here; an empty lookup keeps the existing ToolTip or
        /// Text.
        /// </summary>
        protected override void OnInitialized(object sender, EventArgs e)
        {
            base.OnInitialized(sender, e);
            if (!string.IsNullOrEmpty(ToolTipResName))
            {
                string tooltipstr = RibbonArx.GetResourceString(ToolTipResName);
                if (!string.IsNullOrEmpty(tooltipstr))
                {
                    base.ToolTip = new RDToolTip(tooltipstr);
                }
            }
            if (!string.IsNullOrEmpty(TextResName))
            {
                string textstr = RibbonArx.GetResourceString(TextResName);
                if (!string.IsNullOrEmpty(textstr))
                {
                    base.Text = textstr;
                }
            }
        }

        /// <summary>
        /// Copies the settings, then pulls values, registers with RDContMgd and subscribes to both
        /// variable names, in the same order and for the same reasons as RDRibbonItem.CopyFrom.
        /// </summary>
        public override void CopyFrom(RibbonItem source)
        {
            base.CopyFrom(source);
            RDRibbonToggleButton_abstract src = source as RDRibbonToggleButton_abstract;
            VarName = src.VarName;
            DependCheckedEnable = src.DependCheckedEnable;
            RDID = src.RDID;
            DependVarName = src.DependVarName;
            ToolTipResName = src.ToolTipResName;
            TextResName = src.TextResName;
            OnInit();
            RDContMgd.AddItem(this);
            if (!string.IsNullOrEmpty(DependVarName)) AeciRibbonEventManager.addListener(this, DependVarName);
            if (!string.IsNullOrEmpty(VarName)) AeciRibbonEventManager.addListener(this, VarName);
        }

        public string VarName
        {
            get { return VarNameProperty; }
            set
            {
                VarNameProperty = value;
                NotifyPropertyChanged("VarName");
            }
        }


        public string DependVarName
        {
            get { return DependVarNameProperty; }
            set
            {
                DependVarNameProperty = value;
                NotifyPropertyChanged("DependVarName");
            }
        }

        public string RDID
        {
            get { return RDIDProperty; }
            set
            {
                RDIDProperty = value;
                NotifyPropertyChanged("RDID");
            }
        }

        public bool DependCheckedEnableProperty = true;
        public bool DependCheckedEnable
        {
            get { return DependCheckedEnableProperty; }
            set
            {
                if (DependCheckedEnableProperty != value)
                {
                    DependCheckedEnableProperty = value;
                    NotifyPropertyChanged("DependCheckedEnable");
                }
            }
        }

        protected virtual void OnInit()
        {
            GetAllValuesFromRD();
        }



        public void GetOneValueFromRD(string varName)
        {
            if (string.IsNullOrEmpty(varName))
            {
                GetAllValuesFromRD();
                return;
            }
            GetVarValueMethod(false, varName);
        }

        public void GetAllValuesFromRD()
        {
            GetVarValueMethod(true, null);
        }

        public virtual void SetRDID(string rdID)
        {
            RDID = rdID;
        }

        void AeciIValueReactor.valueChange(string varName)
        {
            GetOneValueFromRD(varName);
        }

        #region Implement base class methods

        public virtual void SetUIPropertyToRD(string varName, object value)
        {
            if (this.IgnoreValueChange) return;

            try
            {
                AeciRibbonDataManager.setValue(varName, PropertyToRDValueOb(value));
            }
            catch (Exception ex)
            {
                System.Diagnostics.Debug.WriteLine(ex.Message + ex.StackTrace);
            }
        }

        private bool mIgnoreValueChange = false;

        public bool IgnoreValueChange
        {
            get { return mIgnoreValueChange; }
            set
            {
                mIgnoreValueChange = value;
            }
        }

        /// <summary>
        /// Same logic as RDRibbonItem.GetVarValueMethod; RDRibbonToggleButton overrides it to also
        /// swap icons.
        /// </summary>
        public virtual void GetVarValueMethod(bool getAll, string inVarName)
        {
            if (!string.IsNullOrEmpty(VarName))
            {
                if (getAll || VarName.Equals(inVarName))
                {
                    object ob = AeciRibbonDataManager.getValue(VarName);
                    if (ob != null)
                    {
                        IgnoreValueChange = true;

                        SetUIContFromRD(VarName, ob);

                        IgnoreValueChange = false;
                    }
                }
            }

            if (!string.IsNullOrEmpty(DependVarName))
            {
                if (getAll || DependVarName.Equals(inVarName))
                {
                    try
                    {
                        object ob = AeciRibbonDataManager.getValue(DependVarName);
                        if (ob != null)
                        {
                            if (DependCheckedEnable)
                                this.IsEnabled = (bool)ob;
                            else
                                this.IsEnabled = !((bool)ob);
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        public virtual void SetUIContFromRD(string varName, object ob)
        {
            SetUIContFromRDProperty(varName, RDValueToPropertyOb(ob));
        }

        public virtual object PropertyToRDValueOb(object ob)
        {
            return ob;
        }

        public virtual object RDValueToPropertyOb(object ob)
        {
            return ob;
        }
        #endregion
    }

    /// <summary>
    /// Toggle whose IsChecked mirrors a bool variable. Its icons switch between IconName and
    /// IconNameD as the dependent variable enables or disables it.
    /// </summary>
    public class RDRibbonToggleButton : RDRibbonToggleButton_abstract
    {
        public string IconName { get; set; }
        public string IconNameD { get; set; }


        /// <summary>
        /// RDID and both icon names are copied before base.CopyFrom, because the base ends by
        /// calling OnInit, which loads images from IconName. Afterwards a non-empty Text replaces
        /// the tooltip with one showing that text.
        /// </summary>
        public override void CopyFrom(RibbonItem source)
        {
            RDRibbonToggleButton src = source as RDRibbonToggleButton;

            this.RDID = src.RDID;
            this.IconName = src.IconName;
            this.IconNameD = src.IconNameD;
            base.CopyFrom(source);

            if (!string.IsNullOrEmpty(this.Text))
            {
                this.ToolTip = new RDToolTip(this.Text);
            }
        }

        /// <summary>
        /// The normal icons load first, so the button has images even without a dependent value;
        /// base.OnInit then pulls values and may switch to IconNameD. Subscribing to the COLORTHEME
        /// system variable reloads the icons whenever its PropertyChanged fires.
        /// </summary>
        protected override void OnInit()
        {
            LoadImages(this.IconName);
            base.OnInit();
            var systemVariable = Autodesk.AutoCAD.ApplicationServices.Application.UIBindings.SystemVariables["COLORTHEME"];
            if (systemVariable != null)
            {
                systemVariable.PropertyChanged += UpdateCurrentImage;
            }
        }

        /// <summary>
        /// Loads the same icon name at 16x16 for Image and at 32x32 for LargeImage.
        /// </summary>
        protected void LoadImages(string icname)
        {
            this.Image = RibbonArx.LoadImage(icname, new System.Drawing.Size(16, 16));
            this.LargeImage = RibbonArx.LoadImage(icname, new System.Drawing.Size(32, 32));
        }

        /// <summary>
        /// Only a value for VarName is applied, and it must be a boxed bool. Setting IsChecked
        /// raises OnCheckStateChanged, whose write-back is dropped while IgnoreValueChange is set
        /// during a pull.
        /// </summary>
        public override void SetUIContFromRDProperty(string varName, object value)
        {
            if (varName.Equals(this.VarName))
            {
                bool pn = (bool)value;

                if (pn != this.IsChecked)
                {
                    this.IsChecked = pn;
                }
            }
        }

        /// <summary>
        /// Every check-state change, from the user or from Raster Design, goes to
        /// OnMainPropertyChanged; SetUIPropertyToRD drops it when it came from a pull.
        /// </summary>
        protected override void OnCheckStateChanged()
        {
            base.OnCheckStateChanged();
            OnMainPropertyChanged();
        }

        public virtual void OnMainPropertyChanged()
        {
            SetUIPropertyToRD(this.VarName, this.IsChecked);
        }

        /// <summary>
        /// Same as the base version, plus an icon swap after IsEnabled is set: enabled loads
        /// IconName, disabled loads IconNameD. Unlike UpdateCurrentImage, there is no fallback when
        /// IconNameD is empty.
        /// </summary>
        public override void GetVarValueMethod(bool getAll, string inVarName)
        {
            if (!string.IsNullOrEmpty(VarName))
            {
                if (getAll || VarName.Equals(inVarName))
                {
                    object ob = AeciRibbonDataManager.getValue(VarName);
                    if (ob != null)
                    {
                        IgnoreValueChange = true;

                        SetUIContFromRD(VarName, ob);

                        IgnoreValueChange = false;
                    }
                }
            }

            if (!string.IsNullOrEmpty(DependVarName))
            {
                if (getAll || DependVarName.Equals(inVarName))
                {
                    try
                    {
                        object ob = AeciRibbonDataManager.getValue(DependVarName);
                        if (ob != null)
                        {
                            if (DependCheckedEnable)
                                this.IsEnabled = (bool)ob;
                            else
                                this.IsEnabled = !((bool)ob);

                            if (this.IsEnabled)
                            {
                                LoadImages(IconName);
                            }
                            else
                            {
                                LoadImages(IconNameD);
                            }
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }
        /// <summary>
        /// The default parameters let this match the PropertyChanged handler signature and also be
        /// called with no arguments. A disabled button shows IconNameD when one is set; otherwise
        /// IconName is used.
        /// </summary>
        private void UpdateCurrentImage(object sender = null, System.ComponentModel.PropertyChangedEventArgs e = null)
        {
            if (!this.IsEnabled && !string.IsNullOrEmpty(IconNameD))
            {
                LoadImages(IconNameD);
            }
            else
            {
                LoadImages(IconName);
            }
        }
    }

    /// <summary>
    /// Lets owners assign an RDID to either ribbon base type through one call; both base classes
    /// here implement it by setting their RDID property.
    /// </summary>
    public interface IRDRibbonItem
    {
        void SetRDID(string rdID);
    }
}
