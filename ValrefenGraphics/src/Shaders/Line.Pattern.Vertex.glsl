#version 330
// Patterned lines (Renderer.InitializeLinesPatterned): segments whose two ends both carry the
// segment's start, passed on in window coordinates so the pattern runs from there.
uniform mat4 ModelViewProjection;
uniform vec4 Viewport;

layout(location = 0) in vec3 Position;
layout(location = 7) in vec3 PreviousPosition;

out vec2 SegmentStart;

void main()
{
    vec4 start = ModelViewProjection * vec4(PreviousPosition, 1.0);
    SegmentStart = Viewport.xy + (start.xy / start.w * 0.5 + 0.5) * Viewport.zw;
    gl_Position = ModelViewProjection * vec4(Position, 1.0);
}
