/*
 * Reads the public instance fields and properties that an object's own type declares, through
 * reflection, and wraps each value in an ObjectProps chosen by ObjectPropsGenerator.
 * GetNameValuePairs and GetBriefString both list members through getMembersInfo, skip those
 * isIgnorable rejects, and fetch values with getPropertyOrFieldValue. Whether a member is skipped
 * is cached per member in a static dictionary shared by every instance.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;

namespace Autodesk.AutoCAD.ADMigrator
{
    public class CustomizationProperty : ObjectProps
    {
        /// <summary>
        /// Maps each member already checked to whether it is skipped, so the attribute and name
        /// tests run once per member.
        /// </summary>
        static private Dictionary<MemberInfo, bool> s_ignorable = new Dictionary<MemberInfo, bool>();

        private static bool isXmlIgnorable(MemberInfo memberInfo)
        {
            return memberInfo.IsDefined(typeof(XmlIgnoreAttribute), false);
        }

        private static bool isMemberNameIgnorable(MemberInfo memberInfo, Type objectType)
        {
            // Names are compared in lowercase; parent, smallimagebitmap, largeimagebitmap and
            // partialcuifiles are skipped on any type, cuifilename and cuifilebasename only on
            // CustomizationSection.
            string name = memberInfo.Name.ToLower();
            if (name.Equals("parent"))
                return true;

            if (name.Equals("cuifilename") || name.Equals("cuifilebasename"))
            {
                if (objectType == typeof(Autodesk.AutoCAD.Customization.CustomizationSection))
                    return true;
            }

            if (name.Equals("smallimagebitmap"))
                return true;

            if (name.Equals("largeimagebitmap"))
                return true;

            if (name.Equals("partialcuifiles"))
                return true;

            return false;
        }

        private static bool isIgnorable(MemberInfo memberInfo, Type objectType)
        {
            bool ignorable = false;
            // A cached answer is returned first; the XmlIgnore attribute is tested before the name
            // rules.
            if (s_ignorable.TryGetValue(memberInfo, out ignorable))
                return ignorable;

            if (isXmlIgnorable(memberInfo)) //XmlIgnore attribute
                ignorable = true;
            else
                ignorable = isMemberNameIgnorable(memberInfo, objectType);

            // Dictionary.Add throws on a duplicate key, so it is reached only after the lookup
            // above missed.
            s_ignorable.Add(memberInfo, ignorable);

            return ignorable;
        }

        private static object getPropertyOrFieldValue(object owner, MemberInfo memberInfo)
        {
            // Fields and properties use the same getter delegate from DynamicMethodCompiler; any
            // exception while building or calling it yields null, and other member kinds also give
            // null.
            object value = null;
            if (memberInfo is FieldInfo)
            {
                FieldInfo field = memberInfo as FieldInfo;
                var fieldType = field.FieldType;// get field type
                try
                {
                    var handler = DynamicMethodCompiler.CreateGetHandler(owner.GetType(), field);
                    value = handler(owner);
                }
                catch
                {
                    value = null;
                }
            }
            else if (memberInfo is PropertyInfo)
            {
                PropertyInfo property = memberInfo as PropertyInfo;
                var propertyType = property.PropertyType;// get property type
                try
                {
                    var handler = DynamicMethodCompiler.CreateGetHandler(owner.GetType(), property);
                    value = handler(owner);
                }
                catch
                {
                    value = null;
                }
            }
            return value;
        }

        public CustomizationProperty(object obj) : base(obj) { }

        internal virtual List<PropertyValuePair> GetNameValuePairs()
        {
            var list = new List<PropertyValuePair>();
            // A null wrapped object gives an empty list.
            if (TheObject == null)
                return list;

            var memberInfos = getMembersInfo();
            Type objectType = TheObject.GetType();
            foreach (MemberInfo memberInfo in memberInfos)
            {
                //skip Xml ignorable or some member with name that are known to cause issues
                if (isIgnorable(memberInfo, objectType))
                    continue;

                object value = null;
                Type type = null;
                // The declared member type, not the runtime type of the value, chooses the
                // wrapper, so a null value still gets a wrapper of the matching kind.
                if (memberInfo is FieldInfo)
                    type = (memberInfo as FieldInfo).FieldType;
                else if (memberInfo is PropertyInfo)
                    type = (memberInfo as PropertyInfo).PropertyType;

                value = getPropertyOrFieldValue(TheObject, memberInfo);
                
                ObjectProps valueProps = ObjectPropsGenerator.GetObjectProps(type, value);
                if (valueProps != null)
                {
                    // The wrapper is named after the member so its brief string can show it.
                    valueProps.Name = memberInfo.Name;
                    list.Add(new PropertyValuePair(memberInfo, valueProps));
                }
            }

            return list;
        }

        private List<MemberInfo> getMembersInfo()
        {
            // DeclaredOnly leaves out inherited members; properties come before fields in the
            // returned list.
            PropertyInfo[] propertyInfos = TheObject.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly);
            FieldInfo[] fieldInfos = TheObject.GetType().GetFields(BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly);

            var membersInfo = new List<MemberInfo>();
            membersInfo.AddRange(propertyInfos);
            membersInfo.AddRange(fieldInfos);

            return membersInfo;
        }

        /// <summary>
        /// Get property or field value
        /// </summary>
        /// <param name="owner">the object that declared the property</param>
        /// <param name="propertyName">property name</param>
        /// <param name="getProperty">Get property or field. True: get property, False: get field</param>
        /// <returns>result value</returns>
        private static object getMemberValue(object owner, string propertyName, bool getProperty)
        {
            object result = null;
            // Reads one named public instance member declared on the owner's own type, as a
            // property or a field depending on getProperty; a missing member or any other failure
            // gives null.
            BindingFlags dynamicBindFlag = getProperty ? BindingFlags.GetProperty : BindingFlags.GetField;

            //Now, Invoke MemberType
            try
            {
                result = owner.GetType().InvokeMember(propertyName,
                    BindingFlags.Instance | BindingFlags.Public | dynamicBindFlag | BindingFlags.DeclaredOnly,
                    Type.DefaultBinder, owner, null); //| BindingFlags.FlattenHierarchy  will cause ambiguous match
            }
            catch // sometimes it will cause exception, for example, the wrapper classes do not have the member.
            {
                result = null;
            }

            return result;
        }

        public override string GetBriefString()
        {
            if (TheObject == null)
                return "NULL";

            var ret = "";
            var memberInfos = getMembersInfo();
            Type objectType = TheObject.GetType();
            foreach (MemberInfo memberInfo in memberInfos)
            {
                //skip Xml ignorable or special member that certainty causes issue.
                if (isIgnorable(memberInfo, objectType))
                    continue;

                var value = getPropertyOrFieldValue(TheObject, memberInfo);

                string valueString = "";
                // Only values whose runtime type is string-like are printed; others leave the
                // value empty, e.g. a member Count of 3 and a list member Items give "Count =
                // 3;Items = ;".
                if (value != null && StringLikeProperty.IsStringLike(value.GetType()))
                {
                    valueString = value.ToString();
                }

                ret += memberInfo.Name + " = " + valueString + ";";
            }
            
            return ret;
        }
    }
}
