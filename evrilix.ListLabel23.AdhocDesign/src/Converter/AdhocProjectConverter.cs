/*
 * Picks a concrete converter from the project's runtime type and delegates the whole conversion to
 * it, passing the same context and output file.
 */
using System;
using evrilix.ListLabel23.AdhocDesign.ObjectModel;

namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    internal class AdhocProjectConverter : IAdhocProjectConverter
    {
        private readonly ProjectConverterContext _context;

        public AdhocProjectConverter(ProjectConverterContext context)
        {
            _context = context;
        }

        public AdhocConverterResult ConvertToLlProject(AdhocProject project, ListLabel ll, string outputFile)
        {
            IAdhocProjectConverter converter;
            if (project is SimpleTableProject)
            {
                converter = new SimpleTableConverter(_context);
            }
            else if (project is SimpleChartProject)
            {
                converter = new SimpleChartConverter(_context);
            }
            else
            {
                // Any other project type fails with NotImplementedException naming the type,
                // before any converter runs.
                throw new NotImplementedException($"There is no converter for project type {project.GetType().Name}");
            }

            return converter.ConvertToLlProject(project, ll, outputFile);
        }
    }
}
