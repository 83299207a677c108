#version 330
// Textured surfaces (Renderer.InitializeSurfaceFills with a texture), such as the full-screen
// texture that anti-aliasing adds up: the texture is drawn as it is, the fill colour is not applied.
uniform mat4 ModelViewProjection;

layout(location = 0) in vec3 Position;
layout(location = 1) in vec2 TextureCoordinate;
layout(location = 4) in vec4 FillColor;

out vec2 Coordinate;

void main()
{
    Coordinate = TextureCoordinate;
    gl_Position = ModelViewProjection * vec4(Position, 1.0);
}
