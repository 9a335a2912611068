using System;

namespace Welvevik.VB.Comments
{
    /// <summary>
    ///   Create a new 'value' attribute.
    /// </summary>
    [VBXC_Summary("Create a new 'value' attribute.")]   [AttributeUsage(AttributeTargets.Property, Inherited = false, AllowMultiple = false)]
    public class VBXC_ValueAttribute : Attribute
    {
        // Private variables.
        private string m_propertydescription;

        /// <summary>
        ///   Get or set the PropertyDescription.
        /// </summary>
        [VBXC_Summary("Get or set the PropertyDescription.")]   public string PropertyDescription
        {
            // Get the value.
            get { return m_propertydescription; }
            // Set the value.
            set { m_propertydescription = value; }
        }

        /// <summary>
        ///   Create a new 'value' attribute.
        /// </summary>
        /// <param name = "propertydescription">The description you wish to show in the 'value' tag.</param>
        [VBXC_Summary("Create a new 'value' attribute.")]   public VBXC_ValueAttribute([VBXC_Param("The description you wish to show in the 'value' tag.")]   string propertydescription)
        {
            // Set the default values.
            m_propertydescription = propertydescription;
        }
    }
}
