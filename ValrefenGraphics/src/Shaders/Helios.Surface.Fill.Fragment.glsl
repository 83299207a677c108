#version 330
in vec4 Color;

out vec4 FragColor;

void main()
{
    FragColor = Color;
}
