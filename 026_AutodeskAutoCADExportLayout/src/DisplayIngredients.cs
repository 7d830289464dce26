using System;
using System.Collections;
using System.Collections.Generic;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal.Runtime;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    ///   Stores drawing properties to show in the export layout dialog,
    ///   It is an enumerator class that stores DBObject, Color, LineWeight items
    ///   using the same generic collection implemenation class.
    /// </summary>
    /// 
    sealed class DisplayIngredients : IEnumerable<ObjectIngredient>
    {
        /// <summary>
        /// Items keep the order in which they were appended, and that order is the order they are
        /// enumerated.
        /// </summary>
        List<ObjectIngredient> _ingredientList;

        /// <summary>
        /// This class stores entity properties and will be displayed in the export layout dialog,
        /// It stores a collection of any type DBObject
        /// </summary>        
        
        internal DisplayIngredients()
        {
            _ingredientList = new List<ObjectIngredient>();
        }

        ///<summary>
        /// Helper enumerator class to support iteration over the collection,
        /// in this implementation, it iterates over _ingredientList which is of type List<ObjectIngredient>
        ///</summary>
        
        public IEnumerator<ObjectIngredient> GetEnumerator()
        {
            // Returns the list's enumerator, so appending during enumeration throws.
            return _ingredientList.GetEnumerator();
        }

        /// <summary>
        /// Enumerator interface member implementation
        /// </summary>

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _ingredientList.GetEnumerator();
        }

        ///<summary>
        /// Appends the collection with the specified DBObject
        ///</summary>
        /// 
        ///<param name="dbobj"> Specified DBObject </param>
        
        internal void Append(DBObject dbobj)
        {
            // The object is wrapped as passed, without a null check here.
            _ingredientList.Add(new ObjectIngredient(dbobj));
        }

        ///<summary>
        /// Appends the collection with the specified Entity color 
        ///</summary>
        /// 
        ///<param name="clr"> Entiyty color </param>
        
        internal void Append(EntityColor clr)
        {
            _ingredientList.Add(new ObjectIngredient(clr));
        }

        ///<summary>
        /// Appends the collection with the specified Line weight
        ///</summary>
        /// 
        ///<param name="lw"> LineWeight </param>

        internal void Append(LineWeight lw)
        {
            _ingredientList.Add(new ObjectIngredient(lw));
        }

        ///<summary>
        /// Appends the collection with the specified string
        ///</summary>
        ///
        ///<param name="name"> String </param>
        ///<param name="typ"> Type of the string object </param>

        internal void Append(String name, ObjectIngredient.IngType typ)
        {
            // Typ tells the ingredient what the string stands for, because different kinds of
            // names share this one overload.
            _ingredientList.Add(new ObjectIngredient(name, typ));
        }

        ///<summary>
        /// Appends the collection with the specified Plotstyle
        ///</summary>
        /// 
        ///<param name="name"> Plotstyle name </param>

        internal void AppendPlotStyle(String name)
        {
            // A plot style descriptor built from a name, kept apart from any database id.
            _ingredientList.Add(new ObjectIngredient(
                new PlotStyleIndependentDescriptor(name)));
        }

        ///<summary>
        /// Appends the collection with the specified plotstyle
        ///</summary>
        /// 
        ///<param name="typ"> Type of plotstyle </param>

        internal void AppendPlotStyle(PlotStyleNameType typ)
        {
            _ingredientList.Add(
                new ObjectIngredient(
                new PlotStyleIndependentDescriptor(typ)));
        }

        ///<summary>
        /// Appends specified value to the collection
        ///</summary>
        /// 
        ///<param name="value"> Specified integer/double value </param>
        ///<param name="typ"> Type of value </param>

        internal void Append(double value, ObjectIngredient.IngType typ)
        {
            // Double values are told apart by typ, since one overload serves all numeric kinds.
            _ingredientList.Add(new ObjectIngredient(value, typ));
        }
    }
}
