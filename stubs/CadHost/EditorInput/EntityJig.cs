// Stand-in for the CAD system: a jig that drags an entity: the editor asks its sampler for a point and
// lets it update the entity (there is no screen to drag on: the point is typed).
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public abstract class EntityJig
    {
        protected EntityJig(Entity entity)
        {
            Entity = entity;
        }

        public Entity Entity { get; }

        protected abstract SamplerStatus Sampler(JigPrompts prompts);

        protected abstract bool Update();

        /// <summary>One sample: OK when a point was given and the entity updated.</summary>
        internal PromptStatus Run(Editor editor)
        {
            var prompts = new JigPrompts(editor);
            SamplerStatus status = Sampler(prompts);
            if (status == SamplerStatus.Cancel || prompts.Status != PromptStatus.OK)
                return prompts.Status;
            Update();
            return PromptStatus.OK;
        }
    }
}
