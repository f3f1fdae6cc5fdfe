using Grand;


namespace Snow
{
}
