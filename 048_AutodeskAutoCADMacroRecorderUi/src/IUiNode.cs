/*
 * Declares the contract for a tree item in the recorder UI. Parent and an observable child list
 * form the hierarchy, text and icon properties feed the display, Expanded and Selected track view
 * state, INode links the recorder node, and changes are reported through INotifyPropertyChanged.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using Autodesk.AutoCAD.MacroRecorder;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    // Defines methods internal to the UI module

    public interface IUiNode : INotifyPropertyChanged
    {
        IUiNode Parent { get; set; }
        ObservableCollection<IUiNode> Children { get; }
        string Label { get; set; }
        string Description { get; }
        string ExtendedToolTip { get; set; }
        string ItalicExtendedToolTip { get; set; }
        object Icon { get; }
        object OverlayIcon { get; }
        bool Paused { get; }
        bool Expanded { get; set; }
        bool Selected { get; set; }
        INode INode { get; }
        void PopulateContextMenu(ref System.Windows.Controls.ContextMenu contextMenu);
        bool CanInsertUserMessage { get; }
        bool CanRequestUserInput { get; }
        bool CanInsertBasePoint { get; }
    }
}
