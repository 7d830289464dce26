/*
 * Ribbon combo item that holds a list of image insertions and the selected one, and copies the
 * selection into InsertionManage. The constructor and CopyFrom both subscribe to three event
 * names, load the insertions and select the first one. valueChange then reloads or clears the list
 * when those events arrive. Setting Images always resets the manager's insertion to null, so
 * Current has to be set after Images to restore a selection.
 */
using System;
using System.Collections;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

using Autodesk.RasterDesign.UI.Menus;
using Autodesk.RasterDesign.ApplicationServices;
using Autodesk.RasterDesign.ManageView;
using Autodesk.RasterDesign.WidthControls;
using Autodesk.RasterDesign.AeciComboBox;

using Autodesk.Windows;
using Autodesk.AutoCAD.Colors;
using Autodesk.RasterDesign.Constants;
using Autodesk.RasterDesign.Ribbon;
using Autodesk.AutoCAD.Windows.Data;
using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.RasterDesign.Ribbon
{
    public class ImageInsertionCombo : RibbonItem, AeciIValueReactor
    {
        /// <summary>
        /// Event names passed to AeciRibbonEventManager.addListener. valueChange compares incoming
        /// names against them with ordinal string equality.
        /// </summary>
        private static string REFRESH_INSERTIONS = "RefreshImageInsertion";
        private static string EMPTY_INSERTIONS = "EmptyImageInsertion";
        private static string REFRESH_INSERTIONS_FOR_ERASE = "RefreshInsertionForErase";

        /// <summary>
        /// Repeats the constructor's subscription and reload after the base copy, so the copy is
        /// filled from InsertionManage's current insertions.
        /// </summary>
        public override void CopyFrom(RibbonItem source)
        {
            base.CopyFrom(source);

            AeciRibbonEventManager.addListener(this, REFRESH_INSERTIONS);
            AeciRibbonEventManager.addListener(this, EMPTY_INSERTIONS);
            AeciRibbonEventManager.addListener(this, REFRESH_INSERTIONS_FOR_ERASE);
            // A null result becomes an empty list, so Images is not null after this line and
            // reading Count is safe.
            Images = InsertionManage.GetInsertions(false) ?? new ArrayList();
            if (Images.Count > 0)
            {
                // The as-cast gives null for an element that is not an ImageInsertion, and the
                // Current setter then passes null to SetInsertion.
                Current = Images[0] as ImageInsertion;
            }
        }

        /// <summary>
        /// These backing fields are public. Writing them directly skips the change notification and
        /// the InsertionManage update that the properties perform.
        /// </summary>
        public ImageInsertion CurrentProperty = new ImageInsertion();
        public ArrayList ImagesProperty = new ArrayList();

        public ImageInsertionCombo()
        {
            AeciRibbonEventManager.addListener(this, REFRESH_INSERTIONS);
            AeciRibbonEventManager.addListener(this, EMPTY_INSERTIONS);
            AeciRibbonEventManager.addListener(this, REFRESH_INSERTIONS_FOR_ERASE);
            Images = InsertionManage.GetInsertions(false) ?? new ArrayList();
            if (Images.Count > 0)
            {
                Current = Images[0] as ImageInsertion;
            }
        }

        /// <summary>
        /// Pushes the selection's Value to InsertionManage, or null when nothing is selected. It
        /// runs after every Current assignment, even when the value is unchanged.
        /// </summary>
        protected virtual void OnCurrentChanged()
        {
            if (Current != null)
            {
                InsertionManage.SetInsertion(Current.Value);
            }
            else
            {
                InsertionManage.SetInsertion(null);
            }

        }

        #region Interface

        public ImageInsertion Current
        {
            get
            {
                return CurrentProperty;
            }
            set
            {
                CurrentProperty = value;
                NotifyPropertyChanged("Current");
                OnCurrentChanged();

            }
        }

        public ArrayList Images
        {
            get
            {
                return ImagesProperty;
            }
            // Replacing the list clears the manager's insertion. If the new list is empty, Current
            // keeps its old object while the manager holds null.
            set
            {
                ImagesProperty = value;
                NotifyPropertyChanged("Images");
                InsertionManage.SetInsertion(null);
            }
        }

        #endregion Interface

        #region AeciIValueReactor Members

        /// <summary>
        /// The plain refresh reads insertions with false and the erase refresh reads them with
        /// true. Any other name, including EMPTY_INSERTIONS, empties the list. A null varName
        /// throws at the first Equals.
        /// </summary>
        public void valueChange(string varName)
        {
            if (varName.Equals(REFRESH_INSERTIONS))
            {
                ArrayList imagesList = InsertionManage.GetInsertions(false);
                if (imagesList != null)
                {
                    // Assigning Images first resets the insertion to null, and selecting the first
                    // element afterwards sets it again. An empty list leaves the insertion null.
                    Images = imagesList;
                    if (Images.Count > 0)
                    {
                        Current = Images[0] as ImageInsertion;
                    }
                }
                else
                {
                    // Clear empties the existing list in place, so neither the Images change
                    // notification nor the insertion reset runs.
                    Images.Clear();
                }

            }
            else if (varName.Equals(REFRESH_INSERTIONS_FOR_ERASE))
            {
                ArrayList imagesList = InsertionManage.GetInsertions(true);
                if (imagesList != null)
                {
                    Images = imagesList;
                    if (Images.Count > 0)
                    {
                        Current = Images[0] as ImageInsertion;
                    }
                }
                else
                {
                    Images.Clear();
                }
            }
            else
            {
                Images.Clear();
            }
        }

        #endregion


    }
}
