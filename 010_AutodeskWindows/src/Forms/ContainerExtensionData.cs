using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Design", "CA1001", Justification = "<Pending>")]
    internal class ContainerExtensionData : ComponentExtensionData<ContainerControl>
    {
        /// <summary>
        /// Tracks which registered controls have reported completion during one scaling pass;
        /// AutoScaleCompleted is raised once all have, and only after the container's own
        /// post-scale step.
        /// </summary>
        public class ControlAutoScaleCompletedCollection
        {
            private readonly Dictionary<IControlExtensionAutoScaleCompleted, Boolean> _collection = new Dictionary<IControlExtensionAutoScaleCompleted, Boolean>();
            private readonly ContainerExtensionData _container;

            public ControlAutoScaleCompletedCollection(ContainerExtensionData container)
            {
                _container = container;
            }

            public void Add(IControlExtensionAutoScaleCompleted control)
            {
                // Dictionary.Add throws if the same control is added twice.
                _collection.Add(control, false);
                control.ControlAutoScaleCompleted += Control_ControlAutoScaleCompleted;
            }
            private Boolean _scaling;
            private void Control_ControlAutoScaleCompleted(Object sender, EventArgs e)
            {
                // Performance wise ^ it's better the reverse: always register all controls after container end.
                // Need to delay the Frame END after the container one, the opposite will usually be a noop.
                // Better not to use Active with COM/Ribbons, iUiAdaptiveMode resizes the ribbon and it will end prematurly.
                if (!_scaling)
                    return;

                // As designed, it's responsability of the Add function not to register other containers.
                // As additional checks they can register and terminate the parent scaling.
                if (!(sender is IControlExtensionAutoScaleCompleted control))
                    return;

                if (!_collection.ContainsKey(control))
                    return;

                _collection[control] = true;

                // While the container is still scaling, completion waits for its post-scale step,
                // which calls TryEnd itself.
                if (!_container.ContainerScaling)
                    TryEnd();
            }
            public void Remove(IControlExtensionAutoScaleCompleted control)
            {
                control.ControlAutoScaleCompleted -= Control_ControlAutoScaleCompleted;
                _collection.Remove(control);
            }
            public void Begin()
            {
                if (_scaling)
                    return;

                // The keys are copied first because changing dictionary values while enumerating
                // the keys throws.
                foreach (var control in _collection.Keys.ToArray())
                    _collection[control] = false;

                _scaling = true;
            }
            public void TryEnd()
            {
                if (!_scaling)
                    return;

                // Any control still pending keeps the pass open; an empty collection ends it at
                // once.
                foreach (var status in _collection.Values)
                    if (!status)
                        return;

                End();
            }
            public void End()
            {
                if (!_scaling)
                    return;

                // Cleared before the handlers run, so a TryEnd or End raised from a handler sees
                // the pass closed and does not raise AutoScaleCompleted again.
                _scaling = false;
                _container.AutoScaleCompleted?.Invoke(_container.Component, EventArgs.Empty);
            }
        }
        public ControlAutoScaleCompletedCollection ControlAutoScaleCompleted { get; }
        public ContainerExtensionData()
        {
            ControlAutoScaleCompleted = new ControlAutoScaleCompletedCollection(this);
        }

        protected internal override void Attach(ContainerControl component)
        {
            base.Attach(component);
            component.Layout += Component_Layout;
        }
        /// <summary>
        /// True between OnScaleControl and the post-scale step that consumes the pending relative
        /// factor.
        /// </summary>
        public Boolean ContainerScaling => _onScaleControl != null;
        private void Component_Layout(Object sender, LayoutEventArgs e)
        {
            // Only a layout of the container itself counts as the end of its scaling, not a layout
            // of a child.
            if (!ReferenceEquals(e.AffectedComponent, Component))
                return;

            if (!ContainerScaling)
                return;

            OnPostContainerScale();
        }
        protected internal override void Detach(ContainerControl component)
        {
            component.Layout -= Component_Layout;
            base.Detach(component);
        }

        private Boolean _onPostContainerScale;
        private void OnPostContainerScale()
        {
            // Guards against reentry when a post-scale handler causes another layout of the
            // container.
            if (_onPostContainerScale)
                return;

            _onPostContainerScale = true;
            OnPostContainerScale(new ContainerScaleEventArgs(AbsoluteFactor, _onScaleControl!.Value));
            _onScaleControl = null;
            _onPostContainerScale = false;
        }
        public event EventHandler AutoScaleCompleted;
        public event EventHandler<ContainerScaleEventArgs> PostContainerScale;
        protected virtual void OnPostContainerScale(ContainerScaleEventArgs e)
        {
            PostContainerScale?.Invoke(this, e);
            ControlAutoScaleCompleted.TryEnd();
        }
        public event EventHandler<ContainerScaleEventArgs> PreContainerScale;
        protected virtual void OnPreContainerScale(ContainerScaleEventArgs e)
        {
            ControlAutoScaleCompleted.Begin();
            PreContainerScale?.Invoke(this, e);
        }

        // Concept of absolute scale factor seems wrong.
        public ScaleFactor2D AbsoluteFactor { get; private set; } = ScaleFactor2D.One;
        // Set when the container dimensions are set and PostContainerScale when the things are updated.
        // There are a few problems with this approach,
        // for example using Manual scale mode the user changes are ignored, setting a different styled controls will not trigger children DL (like buttons that depends on images and text labels depend on the parent font)
        // Maybe Layout shouldn't be used but SizeChanged, but it should be placed towards the abstract scaling (probably at the ambient scale).
        private ScaleFactor2D? _onScaleControl;
        /// <summary>
        /// A scale that arrives before the previous one finished posting is posted first and its
        /// pass forced closed. The absolute factor is the running product, for example 1.5 after
        /// 1.25 gives 1.875.
        /// </summary>
        public void OnScaleControl(SizeF factor)
        {
            if (ContainerScaling)
            {
                OnPostContainerScale();
                ControlAutoScaleCompleted.End();
            }

            ContainerScaleEventArgs scaling = new ContainerScaleEventArgs(new ScaleFactor2D(factor.Width * AbsoluteFactor.X, factor.Height * AbsoluteFactor.Y), factor.ToScaleFactor2D());
            OnPreContainerScale(scaling);
            _onScaleControl = scaling.RelativeFactor;
            AbsoluteFactor = scaling.AbsoluteFactor;
        }
    }
    internal sealed class ContainerScaleEventArgs : EventArgs
    {
        public ContainerScaleEventArgs(ScaleFactor2D absolute, ScaleFactor2D relative)
        {
            AbsoluteFactor = absolute;
            RelativeFactor = relative;
        }

        public ScaleFactor2D AbsoluteFactor { get; }
        public ScaleFactor2D RelativeFactor { get; }
    }
}
