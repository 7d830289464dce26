// Stand-in for the CAD system: the drawing's named layer states. A state keeps, for each layer, the
// properties of its mask (on, frozen, locked, frozen in the current viewport); restoring puts them back.
// The states live in a dictionary of the drawing, which carries the xdata that a plug-in gives it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayerStateManager
    {
        private readonly Database database;
        private readonly Dictionary<string, LayerState> states = new Dictionary<string, LayerState>(StringComparer.OrdinalIgnoreCase);

        internal LayerStateManager(Database database)
        {
            this.database = database;
        }

        internal sealed class LayerState
        {
            public LayerStateMasks Mask;
            public Dictionary<string, bool[]> Layers = new Dictionary<string, bool[]>(StringComparer.OrdinalIgnoreCase);
        }

        public bool HasLayerState(string name) => states.ContainsKey(name);

        /// <summary>The dictionary that holds the states (made on first use).</summary>
        public ObjectId LayerStatesDictionaryId(bool createIfNonExistent) => database.LayerStatesDictionary.ObjectId;

        public void SaveLayerState(string sName, LayerStateMasks mask, ObjectId viewport)
        {
            var vp = viewport.IsNull ? null : database.GetObject(viewport) as Viewport;
            var state = new LayerState { Mask = mask };
            foreach (LayerTableRecord l in database.Layers)
                state.Layers[l.Name] = new[] { l.IsOff, l.IsFrozen, l.IsLocked, vp != null && vp.IsLayerFrozenInViewport(l.ObjectId) };
            states[sName] = state;
        }

        public void RestoreLayerState(string sName, ObjectId viewport, int restoreFlags, LayerStateMasks mask)
        {
            if (!states.TryGetValue(sName, out LayerState state))
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound);
            mask &= state.Mask;
            var vp = viewport.IsNull ? null : database.GetObject(viewport) as Viewport;
            foreach (LayerTableRecord l in database.Layers)
            {
                if (!state.Layers.TryGetValue(l.Name, out bool[] s))
                    continue;
                if ((mask & LayerStateMasks.On) != 0) l.IsOff = s[0];
                if ((mask & LayerStateMasks.Frozen) != 0) l.IsFrozen = s[1];
                if ((mask & LayerStateMasks.Locked) != 0) l.IsLocked = s[2];
                if (vp != null && (mask & LayerStateMasks.CurrentViewport) != 0)
                {
                    if (s[3]) vp.FreezeLayersInViewport(new[] { l.ObjectId }.GetEnumerator());
                    else vp.ThawLayersInViewport(new[] { l.ObjectId }.GetEnumerator());
                }
            }
        }

        public void DeleteLayerState(string sName)
        {
            if (!states.Remove(sName))
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound);
        }

        /// <summary>The names of the layers in the state (invert: those of the drawing that are not).</summary>
        public ArrayList GetLayerStateLayers(string sName, bool invert)
        {
            if (!states.TryGetValue(sName, out LayerState state))
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound);
            return new ArrayList(database.Layers.Select(l => l.Name).Where(n => state.Layers.ContainsKey(n) != invert).ToList());
        }
    }
}
