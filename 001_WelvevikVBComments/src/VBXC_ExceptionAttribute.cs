using System;

namespace Welvevik.VB.Comments
{
    /// <summary>
    ///   Create a new 'exception' attribute.
    /// </summary>
    [VBXC_Summary("Create a new 'exception' attribute.")]   [AttributeUsage(AttributeTargets.Class | AttributeTargets.Constructor | AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Field | AttributeTargets.Delegate, Inherited = false, AllowMultiple = false)]
    public class VBXC_ExceptionAttribute : Attribute
    {
        // Private variables.
        string m_member;
        /// <summary>
        /// AllowMultiple is false, so each member can carry one exception attribute at most.
        /// </summary>
        string m_description;

        /// <summary>
        ///   Get or Set the Member.
        /// </summary>
        [VBXC_Summary("Get or Set the Member.")]   public string Member
        {
            // Get the value.
            get { return m_member; }
            // Set the value.
            set { m_member = value; }
        }

        /// <summary>
        ///   Get or Set the Description.
        /// </summary>
        [VBXC_Summary("Get or Set the Description.")]   public string Description
        {
            // Get the value.
            get { return m_description; }
            // Set the value.
            set { m_description = value; }
        }

        /// <summary>
        ///   Create a new <exception> attribute.
        /// </summary>
        /// <param name = "member">A reference to an exception that is available from the current compilation environment.</param>
        [VBXC_Summary("Create a new <exception> attribute.")]   public VBXC_ExceptionAttribute([VBXC_Param("A reference to an exception that is available from the current compilation environment.")]   string member)
        {
            // Set the default values.
            m_member = "";
            // The empty defaults are replaced by the lines below; a null member is stored as null.
            m_description = "";
            // The member text is kept as given, without any check that it names a real exception
            // type.
            m_member = member;
            m_description = Description;
        }

        /// <summary>
        ///   Create a new <exception> attribute.
        /// </summary>
        /// <param name = "member">A reference to an exception that is available from the current compilation environment.</param>
        /// <param name = "description">A description to show for the exception.</param>
        [VBXC_Summary("Create a new <exception> attribute.")]   public VBXC_ExceptionAttribute([VBXC_Param("A reference to an exception that is available from the current compilation environment.")]   string member, [VBXC_Param("A description to show for the exception.")]   string description)
        {
            // Set the default values.
            m_member = "";
            // Both defaults are overwritten just below, so passing null stores null rather than
            // "".
            m_description = "";
            m_member = member;
            // This overload is the one that carries a description into the exception tag.
            m_description = description;
        }
    }
}
