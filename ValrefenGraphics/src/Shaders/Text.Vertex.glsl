#version 330
// Text (Renderer.InitializeText): glyph quads, each corner with its atlas coordinate and page (z)
// and the text cell's anchor. Billboard text is laid out in the plane of the glyphs around the
// anchor and turned to face the camera; other text is placed in the scene as it is.
uniform mat4 ModelViewProjection;
uniform vec3 CameraPosition;
uniform vec3 CameraUp;
uniform vec3 CameraRight;
uniform bool BillboardModeEnabled;

layout(location = 0) in vec3 Position;
layout(location = 1) in vec3 TextureCoordinate;
layout(location = 8) in vec3 BasePosition;

out vec3 Coordinate;

void main()
{
    vec3 position = BillboardModeEnabled ? BasePosition + Position.x * CameraRight + Position.y * CameraUp : Position;
    Coordinate = TextureCoordinate;
    gl_Position = ModelViewProjection * vec4(position, 1.0);
}
