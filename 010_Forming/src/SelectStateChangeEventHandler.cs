using System;using System.Collections.Generic;namespace Forming{public delegate void SelectStateChangeEventHandler(Figure e,bool sele);}
