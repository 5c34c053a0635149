[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("CSharpTests")]
