/*
 * Describes a text label placed in a cell: its text, style id, transform, cell size, offset and
 * alignments, all fixed at construction. Alignment is worked out in two steps.
 * CalculateCellAlignment picks an anchor point inside the cell box from Size.
 * CalculateTextAlignment then shifts the text run so that its matching edge or centre lands on
 * that point. CalculateTotalTransform2D and CalculateTotalTransform3D combine these with Offset
 * and a text scale into one placement transform, and only the 3D one also applies the cell's
 * Transform. Changes are made by copying, as WithTextStyleId does.
 */
using System.ComponentModel;

namespace Valrefen.Core;

[ImmutableObject(true)]
public class TextCell
{
    /// <summary>
    /// The transform includes rotation to "print" a label,
    /// and other custom transformations for special effects.
    /// </summary>
    public Transform3 Transform { get; } = Transform3.Identity;

    /// <summary>
    /// The extent of the cell box that CalculateCellAlignment measures against; constructors
    /// without a size parameter keep this default.
    /// </summary>
    public Vector2 Size { get; } = new();

    public Vector2 Offset { get; } = new();

    public TextCell() { }

    /// <summary>
    /// Passes every property to the seven-argument constructor, so WithTextStyleId starts from a
    /// full copy and only replaces the style id.
    /// </summary>
    private TextCell(TextCell cell) : this(cell.Text, cell.TextStyleId, cell.Transform, cell.Size, cell.Offset, cell.VerticalAlignment, cell.HorizontalAlignment) { }

    public TextCell(string text) { Text = text; }

    public TextCell(string text, string textStyleId)
    {
        Text = text;
        TextStyleId = textStyleId;
    }

    public TextCell(string text, string textStyleId, Transform3 transform)
    {
        Text = text;
        TextStyleId = textStyleId;
        Transform = transform;
    }

    public TextCell(string text, string textStyleId, Transform3 transform, AlignVertical verticalAlignment)
        : this(text, textStyleId, transform)
    {
        VerticalAlignment = verticalAlignment;
    }

    public TextCell(string text, string textStyleId, Transform3 transform, AlignVertical verticalAlignment, AlignHorizontal horizontalAlignment)
    {
        Text = text;
        TextStyleId = textStyleId;
        Transform = transform;
        VerticalAlignment = verticalAlignment;
        HorizontalAlignment = horizontalAlignment;
    }

    public TextCell(string text, string textStyleId, Transform3 transform, Vector2 offset, AlignVertical verticalAlignment, AlignHorizontal horizontalAlignment)
    {
        Text = text;
        TextStyleId = textStyleId;
        Transform = transform;
        Offset = offset;
        VerticalAlignment = verticalAlignment;
        HorizontalAlignment = horizontalAlignment;
    }

    public TextCell(string text, string textStyleId, Transform3 transform, Vector2 size, Vector2 offset, AlignVertical verticalAlignment, AlignHorizontal horizontalAlignment)
    {
        Text = text;
        TextStyleId = textStyleId;
        Transform = transform;
        Size = size;
        Offset = offset;
        VerticalAlignment = verticalAlignment;
        HorizontalAlignment = horizontalAlignment;
    }

    public TextCell(string text, Transform3 transform)
    {
        Text = text;
        Transform = transform;
    }

    public TextCell(string text, Transform3 transform, AlignVertical verticalAlignment, AlignHorizontal horizontalAlignment)
    {
        Text = text;
        Transform = transform;
        VerticalAlignment = verticalAlignment;
        HorizontalAlignment = horizontalAlignment;
    }

    public TextCell(string text, Transform3 transform, Vector2 size, Vector2 offset, AlignVertical verticalAlignment, AlignHorizontal horizontalAlignment)
    {
        Text = text;
        Transform = transform;
        Size = size;
        Offset = offset;
        VerticalAlignment = verticalAlignment;
        HorizontalAlignment = horizontalAlignment;
    }

    public string Text { get; }

    /// <summary>
    /// The private setter lets WithTextStyleId replace the value on a fresh copy through an object
    /// initializer; constructors without a style id leave it null.
    /// </summary>
    public string TextStyleId { get; private set; }
    
    /// <summary>
    /// Creates a copy of the current instance with the specified text style ID.
    /// </summary>
    /// <param name="textStyleId">The text style ID to assign to the copied instance.</param>
    /// <returns>A new TextCell instance with the specified text style ID.</returns>
    public TextCell WithTextStyleId(string textStyleId) => new(this) { TextStyleId = textStyleId };

    public AlignVertical VerticalAlignment { get; }

    public AlignHorizontal HorizontalAlignment { get; }

    private Vector3 _CellAlignment;
    /// <summary>
    /// Computed on first read and kept, which stays correct because Size and the alignments are
    /// get-only and never change after construction.
    /// </summary>
    public Vector3 CellAlignment => _CellAlignment ??= CalculateCellAlignment();

    public Vector3 CalculateCellAlignment()
    {
        // Measures x from the cell's left edge; for example Center with Size.X = 10 gives 5.
        var x = HorizontalAlignment switch
        {
            AlignHorizontal.Left => 0.0,
            AlignHorizontal.Center => Size.X / 2,
            AlignHorizontal.Right => Size.X,
            _ => throw new ArgumentOutOfRangeException()
        };
        // Measures y upward from the bottom edge, so Top gives Size.Y and Bottom gives 0; an
        // undefined enum value throws.
        var y = VerticalAlignment switch
        {
            AlignVertical.Top => Size.Y,
            AlignVertical.Middle => Size.Y / 2,
            AlignVertical.Bottom => 0.0,
            _ => throw new ArgumentOutOfRangeException()
        };
        return new Vector3(x, y, 0.0);
    }

    private Vector3 _AnchorPosition;
    /// <summary>
    /// Cached the same way as CellAlignment.
    /// </summary>
    public Vector3 AnchorPosition => _AnchorPosition ??= CalculateAnchorPosition();

    public Vector3 CalculateAnchorPosition()
    {
        var alignment = CalculateCellAlignment();
        // The offset is added before transforming, so it is expressed in the cell's local frame
        // and turns and moves with the cell.
        return (alignment + new Vector3(Offset, 0.0)).Transform(Transform);
    }

    public Transform3 CalculateTotalTransform2D(double textScale, double textLength, double ascent, double descent)
    {
        // The 2D form leaves out both the cell-box alignment and the cell Transform: it only
        // scales the glyphs and shifts them by the text alignment plus Offset.
        return Transform3
            .CreateScaling(textScale)
            .Translate(CalculateTextAlignment(textLength, ascent, descent) + new Vector3(Offset, 0.0));
    }

    public Transform3 CalculateTotalTransform3D(double textScale, double textLength, double ascent, double descent)
    {
        // For example, Center/Middle with Size (10, 4), textLength 8, ascent 3 and zero offset
        // gives (-4, -1.5) + (5, 2) = (1, 0.5).
        var alignment = CalculateTextAlignment(textLength, ascent, descent) + CalculateCellAlignment() + new Vector3(Offset, 0.0);
        // With translations turned off, only the scaling and rotation part of Transform acts on
        // the alignment vector; the translation reaches the result through PreMultiply on the next
        // line.
        alignment = alignment.Transform(Transform, applyScalings: true, applyTranslations: false);
        // Scales the text, combines it with the cell Transform, then moves it by the transformed
        // alignment.
        return Transform3.CreateScaling(textScale).PreMultiply(Transform).Translate(alignment);
    }

    public Vector3 CalculateTextAlignment(double textLength, double ascent, double descent)
    {
        // Negative shifts pull the text's start back so that its centre or right end sits on the
        // anchor; textLength 8 with Right gives -8.
        var x = HorizontalAlignment switch
        {
            AlignHorizontal.Left => 0.0,
            AlignHorizontal.Center => -textLength / 2,
            AlignHorizontal.Right => -textLength,
            _ => throw new ArgumentOutOfRangeException()
        };
        // Top moves the baseline down by the ascent so the text hangs below the anchor, while
        // Bottom raises it by the descent so descenders rest on the anchor.
        var y = VerticalAlignment switch
        {
            AlignVertical.Top => -ascent,
            AlignVertical.Middle => -ascent / 2,
            AlignVertical.Bottom => descent,
            _ => throw new ArgumentOutOfRangeException()
        };
        return new Vector3(x, y, 0.0);
    }

    public override string ToString() => $"{Text}, {TextStyleId}";
}
