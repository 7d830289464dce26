/*
 * Shows one recorded input prompt, such as a distance, angle, string or selection, as a tree node.
 * Its label is the entered value, and its description is the prompt followed by that value.
 * Editing the label writes the new text back into the recorded node, notifies listeners and saves
 * the macro; a failure raises a type-mismatch dialog. The icon key is chosen first from the
 * prompt's return status and then from its input mode, and UiGetPointNode relies on the null
 * returned for unlisted modes to pick its own icons.
 */
using System;
using Autodesk.AutoCAD.MacroRecorder;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Internal.PreviousInput;
using Autodesk.AutoCAD.Windows;
using MenuItem = System.Windows.Controls.MenuItem;
using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
	public class UiGetInputNode : BaseUiNode
	{
		public UiGetInputNode(INode node) : base(node)
		{
		}

		public override void PopulateContextMenu(ref ContextMenu contextMenu)
		{
			base.PopulateContextMenu(ref contextMenu);

            // Items added by the base are discarded; the menu holds only message insertion,
            // request input and edit value.
            contextMenu.Items.Clear();

            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemInsertMessage"]));
            contextMenu.Items.Add(new Separator());
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemRequestInput"]));
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemEditValue"]));
		}

        #region Properties

        public override string Label
        {
            get
            {
                IGetInputNode inputNode = INode as IGetInputNode;
                if (inputNode != null)
                {
                    string value = inputNode.GetValueAsString(true);
                    // An empty recorded value falls back to the base label, so a blank value is
                    // not shown as the label.
                    if (!string.IsNullOrEmpty(value))
                    {
                        return value;
                    }
                }
                return base.Label;
            }
            set
            {
                try
                {
                    IEditable editable = INode as IEditable;

                    // Nodes that do not implement IEditable ignore the new label without notifying
                    // or saving.
                    if (editable != null)
                    {
                        IGetInputNode inputNode = INode as IGetInputNode;

                        if (inputNode != null)
                        {
                            // Setting the text already shown returns early, so an unchanged edit
                            // neither fires notifications nor saves the macro.
                            if (inputNode.GetValueAsString(true) == value)
                            {
                                return;
                            }
                        }

                        editable.SetValue(value);

                        // Notification and saving happen only after SetValue returns without
                        // throwing.
                        this.FirePropertyChanged("");
                        this.SaveMacro();
                    }
                }
                catch (System.Exception)
                {
                    // Any exception from SetValue, the notification or the save is reported to the
                    // user as a value type mismatch instead of propagating.
                    RecorderServices.Instance().TaskDialogUtilities.ValueTypeMismatch(true);
                }
            }
        }

        public override string Description
        {
            get
            {
                IGetInputNode inputNode = INode as IGetInputNode;

                if (!DebugUtil.Verify(inputNode != null))
                {
                    return null;
                }

                // Prompt and value are joined with no separator, so any spacing between them comes
                // from PromptDisplay itself.
                return inputNode.PromptDisplay + inputNode.GetValueAsString(true);
            }
        }

        public override string IconKey
        {
            get
            {
                IGetInputNode inputNode = INode as IGetInputNode;

                if (!DebugUtil.Verify(inputNode != null))
                {
                    return null;
                }

                string key = null;

                // Keyword, cancel and none statuses all take the prompt-and-keyword icon before
                // the input mode is looked at, so such a prompt never gets a distance or angle
                // icon.
                switch (inputNode.ReturnStatus)
                {
                    case RETURNSTATUS.RTKWORD:
                    case RETURNSTATUS.RTCAN:
                    case RETURNSTATUS.RTNONE:
                        return "treePromptInteractionAndKeyword";

                    default:
                        break;
                }

                // Dual input shares the angle icon, and zoom-scale-with-X shares the scale factor
                // icon; any mode not listed leaves key null.
                switch (inputNode.InputMode)
                {
                    case PreviousInput.InputModes.eNOMINAL_DIST:
                        key = "treeDistance";
                        break;

                    case PreviousInput.InputModes.eNOMINAL_ANG:
                        key = "treeAngle";
                        break;

                    case PreviousInput.InputModes.eNOMINAL_DUAL:
                        key = "treeAngle";
                        break;

                    case PreviousInput.InputModes.eNOMINAL_I:
                        key = "treeInteger";
                        break;

                    case PreviousInput.InputModes.eNOMINAL_SCA:
                        key = "treeScaleFac";
                        break;

                    case PreviousInput.InputModes.eNOMINAL_STR:
                        key = "treeString";
                        break;

                    case PreviousInput.InputModes.eNOMINAL_UPPERLEFT:
                        key = "treePromptInteractionAndKeyword";
                        break;

                    case PreviousInput.InputModes.eNOMINAL_X:
                        key = "treeReal";
                        break;

                    case PreviousInput.InputModes.eNOMINAL_SELL_RESULT:
                        key = "treeSelResult";
                        break;

                    case PreviousInput.InputModes.eNOMINAL_ZOOM_SCALE_WITH_X:
                        key = "treeScaleFac";
                        break;
                }
                return key;
            }
        }
        #endregion
    }
}
