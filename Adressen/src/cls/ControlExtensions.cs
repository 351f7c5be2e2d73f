/*
 * Walks a WinForms control tree and caps each data-bound text box's MaxLength from the length
 * annotation on the matching property of entity type T. The field name of a text box's "Text"
 * binding links it to that property.
 */
using System.ComponentModel.DataAnnotations;
using System.Reflection;
using System.Windows.Forms;

namespace Adressen.cls
{
    public static class ControlExtensions
    {
        /// <summary>
        /// MaxLength aus EF-Annotation anwenden
        /// Rekursiv durch Container-Hierarchie
        /// </summary>
        /// <typeparam name="T">Entity-Typ</typeparam>
        /// <param name="container">ControlCollection</param>
        public static void ApplyMaxLengthFromEntity<T>(this Control container)
        {
            foreach (Control control in container.Controls)
            {
                // Recursion runs before the control itself is checked, so text boxes nested at any
                // depth are reached.
                if (control.HasChildren) ApplyMaxLengthFromEntity<T>(control);

                if (control is TextBoxBase textBox)
                {
                    var binding = textBox.DataBindings["Text"];
                    if (binding is not null)
                    {
                        string propertyName = binding.BindingMemberInfo.BindingField;
                        if (!string.IsNullOrEmpty(propertyName))
                        {
                            // The lookup is case-sensitive and covers public properties only, so a
                            // binding field with no such property is skipped.
                            var propertyInfo = typeof(T).GetProperty(propertyName);
                            if (propertyInfo is not null)
                            {
                                var maxLength = propertyInfo.GetCustomAttribute<MaxLengthAttribute>();
                                var stringLength = propertyInfo.GetCustomAttribute<StringLengthAttribute>();

                                // MaxLength wins over StringLength when both are present; for
                                // example, [MaxLength(50)] with [StringLength(40)] gives 50.
                                int? length = maxLength is not null ? maxLength.Length : stringLength?.MaximumLength;
                                // A missing annotation or a length of zero or less leaves the text
                                // box's current MaxLength unchanged.
                                if (length.HasValue && length.Value > 0)
                                {
                                    textBox.MaxLength = length.Value;
                                }
                            }
                        }

                    }
                }

            }
        }
    }
}
