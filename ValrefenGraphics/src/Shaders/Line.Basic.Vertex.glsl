#version 330
// Continuous lines (Renderer.InitializeLinesContinuous): line strips in per-vertex colours.
uniform mat4 ModelViewProjection;

layout(location = 0) in vec3 Position;
layout(location = 3) in vec4 LineColor;

out vec4 Color;

void main()
{
    Color = LineColor;
    gl_Position = ModelViewProjection * vec4(Position, 1.0);
}
