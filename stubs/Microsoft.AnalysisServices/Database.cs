// Stands in for the AMO Database (Microsoft.AnalysisServices.Database): the link from a Tabular database to its
// in-memory Tabular model.
namespace Microsoft.AnalysisServices
{
    public partial class Database
    {
        private Tabular.Model _model;

        /// <summary>The Tabular model of a Tabular database (made on first use); null for a multidimensional one.</summary>
        public Tabular.Model Model
        {
            get
            {
                if (_model == null && ModelType == ModelType.Tabular)
                {
                    Model = new Tabular.Model { Name = Name };
                }

                return _model;
            }

            set
            {
                _model = value;
                if (value != null)
                {
                    value.Database = this;
                }
            }
        }
    }
}
