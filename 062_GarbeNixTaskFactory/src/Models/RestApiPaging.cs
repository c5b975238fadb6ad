/*
 * Holds an endpoint's paging settings: three string values and the IsPagingTokenUrl flag. The
 * strings start null and the flag starts false. No setter validates the values or checks them
 * against each other, so a partly filled instance is accepted. IsFinishedPagingValue is stored as
 * a string, not a bool.
 */
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Models
{
    public class RestApiPaging
    {
        private string _pagingToken;
        private string _isFinishedPagingValue;
        private string _pagingQueryStringValue;
        private bool _isPagingTokenUrl;

        public RestApiPaging()
        {
        }

        public string PagingToken 
        { 
            get { return this._pagingToken;  }
            set { this._pagingToken = value; }
        }

        public string IsFinishedPagingValue 
        { 
            get { return this._isFinishedPagingValue;  }
            set { this._isFinishedPagingValue = value; }
        }

        public string PagingQueryStringValue 
        { 
            get { return this._pagingQueryStringValue;  }
            set { this._pagingQueryStringValue = value; }
        }

        public bool IsPagingTokenUrl 
        { 
            get { return this._isPagingTokenUrl;  } 
            set { this._isPagingTokenUrl = value; }
        }
    }
}
