// Stand-in for the CAD system: a drag of an entity: the editor asks the sampler for input and has
// the entity updated, once, since there is no screen to follow the cursor on.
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

        protected internal abstract SamplerStatus Sampler(JigPrompts prompts);

        protected internal abstract bool Update();
    }
}
