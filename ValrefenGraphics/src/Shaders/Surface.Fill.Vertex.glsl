#version 330
// Surface fill (Renderer.InitializeSurfaceFills): each vertex carries its fill colour.
uniform mat4 ModelViewProjection;

layout(location = 0) in vec3 Position;
layout(location = 4) in vec4 FillColor;

out vec4 Color;

void main()
{
    Color = FillColor;
    gl_Position = ModelViewProjection * vec4(Position, 1.0);
}
