using System;using System.Collections.Generic;namespace Forming{public delegate void FormingSoonDeleteEventHandler(IList<Figure> es);}
