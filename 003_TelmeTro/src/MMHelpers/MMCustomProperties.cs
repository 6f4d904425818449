/*
 * Reads and writes a topic's custom properties through its data container, which counts as holding
 * them only when its container type is custom properties. Every lookup goes through GetCustProp, a
 * scan that returns the first property whose name matches exactly, case included, or null. The
 * topic overload, the existence check, the removal and the setter all build on that lookup.
 */
using Elnerex.MindManager.Interop;

namespace TelmeTro.MMHelpers
{
    /// <summary>
    /// A topic's custom properties, kept in its data container: lookup by name, removal, and text
    /// values for the item fields shown on the topic.
    /// </summary>
    public class MMCustomProperties
    {
        public static bool HasDataContainerProperties(Topic aTopic)
        {
            DataContainer dc = aTopic.DataContainer;
            return dc != null && dc.DataContainerType == MmDataContainerType.mmDataContainerTypeCustomProperties;
        }

        public static CustomProperty GetCustProp(CustomProperties custProps, string name)
        {
            foreach (CustomProperty property in custProps.CustomPropertyCollection)
            {
                if (property.CustomPropertyName == name)
                {
                    return property;
                }
            }
            return null;
        }

        public static CustomProperty GetCustProp(Topic aTopic, string name)
        {
            // A topic whose container holds no custom properties gives null without a scan.
            return HasDataContainerProperties(aTopic) ? GetCustProp(aTopic.DataContainer.CustomProperties, name) : null;
        }

        public static bool DoesTopicCustPropExist(Topic aTopic, string name)
        {
            // A blank name gives false before any lookup.
            return !Utils.IsBlank(name) && GetCustProp(aTopic, name) != null;
        }

        public static void RemoveCustProp(Topic aTopic, string name)
        {
            CustomProperty property = GetCustProp(aTopic, name);
            if (property != null)
            {
                // The property is removed by its Uri; a name no property has leaves the topic
                // unchanged.
                aTopic.DataContainer.CustomProperties.CustomPropertyCollection.RemoveCustomProperty(property.Uri);
            }
        }

        /// <summary>Sets a text property, made when missing and create is set; basic and read-only as given.</summary>
        public static void SetCustomPropStrVal(Topic aTopic, string name, string value, bool create, bool basic, bool readOnly)
        {
            if (!HasDataContainerProperties(aTopic))
            {
                if (!create)
                {
                    return;
                }
                aTopic.DataContainer.InsertCustomProperties();
            }
            CustomProperties custProps = aTopic.DataContainer.CustomProperties;
            CustomProperty property = GetCustProp(custProps, name);
            if (property == null && !create)
            {
                return;
            }
            if (property != null)
            {
                // The read-only flag is lifted for the write and set again from readOnly below.
                property.ReadOnly = false;
            }
            // A null value is written as an empty string.
            custProps.SetCustomPropertyValue(name, value ?? "");
            // Looked up again because a property made by this write was null above.
            property = GetCustProp(custProps, name);
            property.Basic = basic;
            property.ReadOnly = readOnly;
        }
    }
}
