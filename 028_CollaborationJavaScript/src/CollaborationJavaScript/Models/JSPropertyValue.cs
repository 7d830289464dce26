/*
 * Holds a property's raw value, its display text and a LazyLoad flag.
 */
namespace CollaborationJavaScript.Models
{
    public class JSPropertyValue
    {
        public string DisplayValue { get; set; }
        public object Value { get; set; }
        public bool LazyLoad { get; set; }
    }
}
