using System.Collections.Immutable;
using Valrefen.Core.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// None of the nodes has a setter or a constructor that takes arguments. Parent, Child,
    /// Children and the data members stay at their defaults unless a subclass overrides them.
    /// </summary>
    public abstract class Node
    {
        public abstract NodeType NodeType { get; }

        public virtual Node Parent { get; }
    }
    // Base node that can have a single child
    public abstract class SingleNode : Node
    {
        public virtual Node Child { get; }
    }

    // Base node that can have multiple children
    public abstract class MultiNode : Node
    {
        /// <summary>
        /// The default value is a default ImmutableArray, not an empty one, so reading its Length
        /// or enumerating it throws until a subclass overrides Children.
        /// </summary>
        public virtual ImmutableArray<Node> Children { get; }
    }

    public class GroupNode : MultiNode
    {
        public override NodeType NodeType => NodeType.Group;
    }

    public class TransformNode : SingleNode
    {
        public override NodeType NodeType => NodeType.Transform;
        public Transform3 Transform { get; }
    }

    public class CategoryNode : SingleNode
    {
        public override NodeType NodeType => NodeType.Category;
        public string Category { get; }
    }

    // Reference node that links to another node
    public class ReferenceNode : SingleNode
    {
        public override NodeType NodeType => NodeType.Reference;
        public string ReferenceId { get; }
    }

    // Instance node that represents a single instance
    public class InstanceNode : SingleNode
    {
        public override NodeType NodeType => NodeType.Instance;
        public virtual int LocalId { get; }
        public virtual string GlobalId { get; }
        public virtual string Name { get; }
    }
}
