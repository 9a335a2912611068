using System;

namespace Welvevik.VB.Comments
{
    /// <summary>
    ///   Create a new 'remarks' attribute.
    /// </summary>
    [VBXC_Summary("Create a new 'remarks' attribute.")]   [AttributeUsage(AttributeTargets.All & ~AttributeTargets.GenericParameter, Inherited = false, AllowMultiple = true)]
    public class VBXC_RemarksAttribute : Attribute
    {
        // Private variables.
        private string m_description;

        /// <summary>
        ///   Get or set the description.
        /// </summary>
        [VBXC_Summary("Get or set the description.")]   public string Description
        {
            // Get the value.
            get { return m_description; }
            // Set the value.
            set { m_description = value; }
        }

        /// <summary>
        ///   Create a new 'remarks' attribute.
        /// </summary>
        /// <param name = "description">The description you wish to show in the 'remarks' tag.</param>
        [VBXC_Summary("Create a new 'remarks' attribute.")]   public VBXC_RemarksAttribute([VBXC_Param("The description you wish to show in the 'remarks' tag.")]   string description)
        {
            // Set the default values.
            m_description = description;
        }
    }
}
