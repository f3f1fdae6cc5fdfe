using System;using System.Collections.Generic;namespace Forming{public enum ResultStatus{Cancel,Keyword,OK,Other}}
