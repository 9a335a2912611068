using System;

namespace Welvevik.VB.Comments
{
    /// <summary>
    ///   Create a new 'returns' attribute.
    /// </summary>
    [VBXC_Summary("Create a new 'returns' attribute.")]   [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Event | AttributeTargets.ReturnValue, Inherited = false, AllowMultiple = false)]
    public class VBXC_ReturnsAttribute : Attribute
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
        ///   Create a new 'returns' attribute.
        /// </summary>
        /// <param name = "description">The description you wish to show in the 'returns' tag.</param>
        [VBXC_Summary("Create a new 'returns' attribute.")]   public VBXC_ReturnsAttribute([VBXC_Param("The description you wish to show in the 'returns' tag.")]   string description)
        {
            // Set the default values.
            m_description = description;
        }
    }
}
