#version 330
// Helios surface fill (RenderContextSettings.Mode.Helios): each vertex carries its colour.
uniform mat4 ModelViewProjection;

layout(location = 0) in vec3 Position;
layout(location = 4) in vec4 FillColor;

out vec4 Color;

void main()
{
    Color = FillColor;
    gl_Position = ModelViewProjection * vec4(Position, 1.0);
}
