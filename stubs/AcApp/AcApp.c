/* Stand-in for the CAD system's native application module AcApp.crx: objectScale, the command-line
   form of OBJECTSCALE. The host (stubs/CadHost) hands in its managed command when it starts
   (acapp_set_objectscale); objectScale runs it, and does nothing when no host has handed one in. */
typedef void (*command_fn)(void);

static command_fn object_scale;

void acapp_set_objectscale(command_fn command)
{
    object_scale = command;
}

void objectScale(void)
{
    if (object_scale != 0)
        object_scale();
}
