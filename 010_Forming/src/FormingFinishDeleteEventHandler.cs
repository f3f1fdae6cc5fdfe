using System;using System.Collections.Generic;namespace Forming{public delegate void FormingFinishDeleteEventHandler(IList<Figure> es);}
