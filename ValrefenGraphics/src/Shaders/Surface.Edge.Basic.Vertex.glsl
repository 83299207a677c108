#version 330
// Continuous surface edges (Renderer.InitializeEdgesContinuous): line strips in per-vertex colours,
// drawn where they lie; the camera position and the surface normal are bound but not needed here.
uniform mat4 ModelViewProjection;
uniform vec3 CameraPosition;

layout(location = 0) in vec3 Position;
layout(location = 2) in vec3 Normal;
layout(location = 3) in vec4 EdgeColor;

out vec4 Color;

void main()
{
    Color = EdgeColor;
    gl_Position = ModelViewProjection * vec4(Position, 1.0);
}
