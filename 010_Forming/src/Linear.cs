using System;using System.Collections.Generic;namespace Forming{public interface Linear{Pointf Start{get;set;}Pointf End{get;set;}Boundf Bound{get;}Pointf[] Intersect(Linear s);}}
