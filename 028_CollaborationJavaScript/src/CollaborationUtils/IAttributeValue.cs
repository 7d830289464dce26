namespace CollaborationUtils
{
    /// <summary>
    /// A waypoint attribute's value of any type (AdpWaypoint.AttributeValue&lt;T&gt;).
    /// </summary>
    public interface IAttributeValue
    {
    }
}
