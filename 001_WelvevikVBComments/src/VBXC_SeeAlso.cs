using System;

namespace Welvevik.VB.Comments
{
    /// <summary>
    ///   Create a new 'seealso' attribute.
    /// </summary>
    [VBXC_Summary("Create a new 'seealso' attribute.")]   [AttributeUsage(AttributeTargets.All & ~AttributeTargets.GenericParameter, Inherited = false, AllowMultiple = true)]
    public class VBXC_SeeAlso : Attribute
    {
        // Private variables.
        private string _item;
        /// <summary>
        /// The one-argument constructor never sets this field, so HRef is false there and the item
        /// is treated as a code reference rather than a link.
        /// </summary>
        private bool _href;

        /// <summary>
        ///   Get or Set the Item to use for the 'seealso' tag. It may be absolute or relative.
        /// </summary>
        [VBXC_Summary("Get or Set the Item to use for the 'seealso' tag. It may be absolute or relative.")]   public string Item
        {
            // Get the value.
            get { return _item; }
            // Set the value.
            set { _item = value; }
        }

        /// <summary>
        ///   Get or Set the Item to use for the 'seealso' tag. It may be absolute or relative.
        /// </summary>
        [VBXC_Summary("Get or Set the Item to use for the 'seealso' tag. It may be absolute or relative.")] public bool HRef
        {
            // Get the value.
            get { return _href; }
            // Set the value.
            set { _href = value; }
        }

        /// <summary>
        ///   Create a new seealso attribute.
        /// </summary>
        /// <param name = "item">The class, method or other item to be used for the 'seealso'.</param>
        [VBXC_Summary("Create a new seealso attribute.")]   public VBXC_SeeAlso([VBXC_Param("The class, method or other item to be used for the 'seealso'.")]   string item)
        {
            // Set the default values.
            _item = "";
            // Set the item.
            _item = item;
        }

        /// <summary>
        ///   Create a new seealso attribute.
        /// </summary>
        /// <param name = "item">The class, method or other item to be used for the 'seealso'.</param>
        /// <param name = "href">If the item is an href, you must set the value to true.</param>
        [VBXC_Summary("Create a new seealso attribute.")]   public VBXC_SeeAlso([VBXC_Param("The class, method or other item to be used for the 'seealso'.")]   string item, [VBXC_Param("If the item is an href, you must set the value to true.")]   bool href)
        {
            // Set the default values.
            _item = "";
            // Set the item.
            _item = item;
            // Set the value.
            _href = href;
        }
    }
}
