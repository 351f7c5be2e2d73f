/*
 * Tests that ApplyMaxLengthFromEntity reads the MaxLength and StringLength attributes of an
 * entity's properties and copies them to the MaxLength of text boxes whose Text is bound to those
 * properties. It also checks that text boxes inside nested panels are reached, and that a bound
 * property without a length attribute leaves the box unchanged.
 */
using System.ComponentModel.DataAnnotations;

namespace Adressen.Tests;

public class ControlExtensionsTests
{
    private sealed class Entity
    {
        /// <summary>
        /// The three properties cover the cases: MaxLength 40, StringLength 12, and no attribute,
        /// which must keep the text box's own limit.
        /// </summary>
        [MaxLength(40)] public string? Name { get; set; }
        [StringLength(12)] public string? Plz { get; set; }
        public string? Frei { get; set; }
    }

    [Fact]
    public void ApplyMaxLengthFromEntity_SetsLimitsFromAnnotations_AlsoInNestedPanels()
    {
        var entity = new Entity();
        var form = new Panel();
        var inner = new Panel();
        form.Controls.Add(inner);
        var name = new TextBox();
        var plz = new TextBox();
        var frei = new TextBox();
        form.Controls.Add(name);
        inner.Controls.Add(plz);
        inner.Controls.Add(frei);
        name.DataBindings.Add("Text", entity, nameof(Entity.Name));
        plz.DataBindings.Add("Text", entity, nameof(Entity.Plz));
        frei.DataBindings.Add("Text", entity, nameof(Entity.Frei));
        int before = frei.MaxLength;

        form.ApplyMaxLengthFromEntity<Entity>();

        Assert.Equal(40, name.MaxLength);
        Assert.Equal(12, plz.MaxLength);
        Assert.Equal(before, frei.MaxLength);
    }
}
