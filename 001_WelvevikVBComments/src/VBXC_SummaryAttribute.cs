using System;

namespace Welvevik.VB.Comments
{
    /// <summary>
    ///   Create a new 'summary' attribute.
    /// </summary>
    [VBXC_Summary("Create a new 'summary' attribute.")]   [AttributeUsage(AttributeTargets.All & ~AttributeTargets.GenericParameter, Inherited = false, AllowMultiple = false)]
    public class VBXC_SummaryAttribute : Attribute
    {
        // Private Variables
        private string m_description;

        /// <summary>
        ///   Get or set the Description of the summary tag.
        /// </summary>
        [VBXC_Summary("Get or set the Description of the summary tag.")]   public string Description
        {
            // Get the value.
            get { return m_description; }
            // Set the value.
            set { m_description = value; }
        }

        /// <summary>
        ///   Create a new Summary tag
        /// </summary>
        /// <param name = "description">The description you wish to show in the 'summary' tag.</param>
        [VBXC_Summary("Create a new Summary tag")]   public VBXC_SummaryAttribute([VBXC_Param("The description you wish to show in the 'summary' tag.")]   string description)
        {
            // Set the default values.
            m_description = description;
        }
    }
}
