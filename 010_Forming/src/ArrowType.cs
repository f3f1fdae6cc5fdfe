using System;using System.Collections.Generic;namespace Forming{public enum ArrowType:byte{None,ArrowArchTick,ArrowDatumFilled,ArrowClosedBlank}}
