// The web part (023) uses this assembly's internal helpers (logging, core access) as one product.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("evrilix.ListLabel23.Web")]
