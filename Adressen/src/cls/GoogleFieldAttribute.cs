using System;

namespace Adressen.cls
{
    /// <summary>
    /// Markiert ein C#-Property als Feld, welches aus einem JSON mit <b>Category</b> und <b>Text</b> befüllt werden soll
    /// </summary>
    /// <param name="category">"work", "mobile", "home" oder auch andere</param>
    [AttributeUsage(AttributeTargets.Property)]
    public class GoogleFieldAttribute(string category) : Attribute
    {
        /// <summary>
        /// The category is fixed at construction; matching against JSON values is left to the
        /// reader of this attribute.
        /// </summary>
        public string Category { get; } = category;
    }
}
