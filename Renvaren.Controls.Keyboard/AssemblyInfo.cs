using System.Runtime.CompilerServices;

// the key's redraw event and its value are internal, for the keyboard that owns the key; the tests
// read them as that keyboard would
[assembly: InternalsVisibleTo("TORLERIO.Tests.CS")]
